' Manages Forderungskonten for the ZV module by forwarding storage work to an injected
' IFokoManagerIO and wrapping it with checks, logging, licence counting and change-protocol
' entries. It also builds Saldenlisten. Each public CreateSaldenliste method prepares one or two
' SaldenView objects, then a private Internal method loads or receives the accounts, recalculates
' each one, adds rows through SaldenAddRow or SaldenExportAddRow, and accumulates per-claim-type
' totals with ChangeStatistik before the summary and statistics rows are written. The running
' counters _fokoNr, _anzahlKonten and the sums are instance fields: every list run resets them
' first, and FillSaldenStatistics reads them at the end. PerformSaldenexport recalculates the
' filtered accounts, passes them to a salden exporter and returns a Protokoll. Several obsolete
' string overloads convert the string to a ZvAktennummer and delegate to the typed overloads.
Imports System.Windows.Forms
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Akten
Imports Selvolio.Common.Utils
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.Settings.Mahnverfahren
Imports Selvolio.ZV.AkteValueUtils
Imports ZvUi = Selvolio.ZV.UI

Namespace Foko

    Friend Class FokoManager
        Implements IFokoManager

        ''' <summary>
        ''' Column positions of a Saldenexport data row. GetNewSaldenExportRow builds the columns in
        ''' exactly this order, SaldenExportHeader writes the matching headers, and
        ''' RefreshLastSaldenExportRow reads and writes cells by these numbers. Inserting or moving
        ''' a column means changing all three together; otherwise merged rows add values into the
        ''' wrong cells.
        ''' </summary>
        Private Enum SaldenExportColumnIndizes As Integer
            ZvAktenNummer = 0
            Referat = 1
            Aktenkurzbezeichnung = 2
            LetzteBuchung = 3
            Gesamtforderung = 4
            SummeZahlungen = 5
            SummeRaKosten = 6
            AnzahlBuchungen = 7

            ''' <summary>
            ''' Positions 8 to 13 hold the initial amounts, 14 to 19 the paid amounts, 20 to 25 the
            ''' waived amounts and 26 to 31 the open amounts. Each block uses the same claim-type
            ''' order: Hauptforderung, its interest, cost interest, total costs,
            ''' non-interest-bearing costs and interest-bearing costs.
            ''' </summary>
            SummeHauptforderungAnfangswert = 8
            SummeHauptforderungszinsenAnfangswert = 9
            SummeKostenzinsenAnfangswert = 10
            SummeKostenAnfangswert = 11
            SummeUnverzinslicheKostenAnfangswert = 12
            SummeVerzinslicheKostenAnfangswert = 13

            SummeHauptforderungenGezahlt = 14
            SummeHauptforderungszinsenGezahlt = 15
            SummeKostenzinsenGezahlt = 16
            SummeKostenGezahlt = 17
            SummeUnverzinslicheKostenGezahlt = 18
            SummeVerzinslicheKostenGezahlt = 19

            SummeErlassenerHf = 20
            SummeErlassenerHfZinsen = 21
            SummeErlassenerKostenzinsen = 22
            SummeErlassenerKosten = 23
            SummeErlassenerUnverzinslicherKosten = 24
            SummeErlassenerVerzinslicherKosten = 25

            SummeHauptforderungen = 26
            SummeHauptforderungszinsen = 27
            SummeKostenzinsen = 28
            SummeKosten = 29
            SummeUnverzinslicheKosten = 30
            SummeVerzinslicheKosten = 31

            ''' <summary>
            ''' Last fixed column. It holds the sum of payment bookings inside the year window
            ''' passed to SaldenExportAddRow. Optional extra columns selected through
            ''' Exportzusatzfelder follow after this position.
            ''' </summary>
            ZahlungssaldoLetztesJahr = 32
        End Enum

        ''' <summary>
        ''' One row of the per-claim-type summary table. CreateSaldenstatistik creates six of them,
        ''' ChangeStatistik adds each account's amounts, and the Zahlungsquote is filled only after
        ''' all accounts have been added.
        ''' </summary>
        Public Class FokoSaldenstatistik
            Public Forderungsart As String = String.Empty
            Public AnfänglicheBeträge As Double = 0
            Public GezahlteBeträge As Double = 0
            Public OffeneBeträge As Double = 0
            ''' <summary>
            ''' Stored as a fraction, not a percentage. The "#0.00 %" format used for display
            ''' multiplies it by 100, so 0.75 is shown as "75.00 %".
            ''' </summary>
            Public Zahlungsquote As Double = 0
        End Class

        ''' <summary>
        ''' These positions match the order of the six rows that CreateSaldenstatistik builds.
        ''' </summary>
        Private Const HfIdx As Integer = 0
        Private Const HfZinsIdx As Integer = 1
        Private Const KostenzinsIdx As Integer = 2
        Private Const KostenIdx As Integer = 3
        Private Const KostenUnverzIdx As Integer = 4
        Private Const KostenVerzIdx As Integer = 5
        Private Const MaxIdx As Integer = 5

        Private _zvKostenTabelle As String
        Private _fokoNr As Integer
        ''' <summary>
        ''' Sum of CountBuchungenSaldenliste over all accounts in the current list. It is a Double,
        ''' so the per-account figure in FillSaldenStatistics is computed by floating-point division
        ''' and then truncated.
        ''' </summary>
        Private _anzahlBuchungenSumme As Double
        Private _anzahlBuchungenMax As Double
        Private _raKostenSumme As Double
        Private _zahlungen As Double
        ''' <summary>
        ''' Number of accounts actually placed into the current list. Accounts skipped because they
        ''' have no visible booking, because of a Recalc exception or because of the date filter are
        ''' not counted.
        ''' </summary>
        Private _anzahlKonten As Integer
        ''' <summary>
        ''' Passed to DeleteSalden when the filter requests Datenpflege in PerformSaldenexport.
        ''' </summary>
        Private Const MaxSaldenLifetime As Integer = 30
        ''' <summary>
        ''' The euro sign is read once, on first use, from the current user's runtime settings and
        ''' trimmed. A missing value becomes an empty string, so AsEuro then ends with just the
        ''' non-breaking space.
        ''' </summary>
        Private _euroSymbol As New Lazy(Of String)(Function() If(galvolin.common.ramain.RARuntime.Instance.RABenutzer.sEuroZeichen?.Trim(), ""))

        ''' <summary>
        ''' Booking types that count as payments. The whitelist selects the bookings that go into
        ''' the Hebungen of a SaldenView and into the year payment sum of an export row. A booking
        ''' type not listed here is never counted as a payment, even if it reduces the claim.
        ''' </summary>
        Private Shared ReadOnly _zahlungstypen As ZvTypes.BuchungsartEnum() = {
            ZvTypes.BuchungsartEnum.ZahlungAllgemein,
            ZvTypes.BuchungsartEnum.ZahlungAufHf,
            ZvTypes.BuchungsartEnum.ZahlungAufHfZinsen,
            ZvTypes.BuchungsartEnum.ZahlungAufHfZinsenUndHf,
            ZvTypes.BuchungsartEnum.ZahlungAufKostenzinsen,
            ZvTypes.BuchungsartEnum.ZahlungAufUnverzinslicheKosten,
            ZvTypes.BuchungsartEnum.ZahlungAufVerzinslicheKosten,
            ZvTypes.BuchungsartEnum.ZahlungNachBgb}

        ''' <summary>
        ''' Returns an empty text for an account without bookings, so the "Letzte Buchung" column
        ''' stays blank instead of showing whatever LetzterBuchungstext yields for an empty list.
        ''' </summary>
        Private Function GetLetzteBuchung(foko As Forderungskonto) As String
            If foko.Buchungen.Count = 0 Then Return String.Empty
            Return foko.LetzterBuchungstext

        End Function

        ''' <summary>
        ''' Shared across all instances. When set, InitSaldenView with a calculation date titles the
        ''' list with this client's address. It stays set until some caller changes it, so it also
        ''' affects later lists.
        ''' </summary>
        Private Shared _AdressnummerMandant As Integer? = Nothing
        Public Shared Property AdressnummerMandant As Integer?
            Get
                Return _AdressnummerMandant
            End Get
            Set
                _AdressnummerMandant = Value
            End Set
        End Property

        ''' <summary>
        ''' These fields are filled once in the protected constructor. Every instance therefore uses
        ''' the same Configuration and RARuntime singletons.
        ''' </summary>
        Private ReadOnly _logger As log4net.ILog = Nothing
        Private ReadOnly _config As selvolio.zv.Core.Configuration
        Private ReadOnly _raMain As galvolin.common.ramain.RARuntime
        Private ReadOnly _useLongAktenkurzbezeichnung As Boolean
        ''' <summary>
        ''' Filled lazily by the ProtokollManager property on first use.
        ''' </summary>
        Private _protocollManager As selvolio.zv.Protokoll.IProtokollManager

        ''' <summary>
        ''' Leaves _ioManager unset. Every storage call forwards to _ioManager, so instances must be
        ''' created through the Friend constructor that takes an IFokoManagerIO.
        ''' </summary>
        Protected Sub New()
            _config = selvolio.zv.Core.Configuration.Instance
            _logger = LibFactory.GetLogger()
            _raMain = galvolin.common.ramain.RARuntime.Instance
            Dim datDollar As String = galvolin.common.ramain.RARuntime.Instance.RADatDollar(693)
            ' Read once per instance: if the runtime setting string contains "C", all list and
            ' export rows show sAktenkurzbezeichnung_1 instead of sAktenkurzbezeichnung.
            _useLongAktenkurzbezeichnung = datDollar.Contains("C")
        End Sub

        ''' <summary>
        ''' Stored on the IO manager, not here. Setting it changes the read mode of every later
        ''' LoadBulk run on that manager, including runs started by other callers.
        ''' </summary>
        Public Property AktenLeseart As galvolin.stm.clsAktenroutinen.raEnumlleseart Implements IFokoManagerIO.AktenLeseart
            Get
                Return _ioManager.AktenLeseart
            End Get
            Set(value As galvolin.stm.clsAktenroutinen.raEnumlleseart)
                _ioManager.AktenLeseart = value
            End Set
        End Property

        ''' <summary>
        ''' Appends all bookings of the source account to the destination and saves the destination.
        ''' If the destination does not exist yet, it is first created in memory from its Akte, and
        ''' Save then stores it as a new account. Bookings are added without checking for
        ''' duplicates, so copying twice adds the source bookings twice.
        ''' </summary>
        Public Function CopyBuchungen(srcZvAktennummer As ZvAktennummer, destZvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean Implements IFokoManager.CopyBuchungen
            errorText = String.Empty
            ' Copying an account onto itself is refused before anything is loaded.
            If srcZvAktennummer = destZvAktennummer Then
                errorText = String.Format("Die Kontonummer '{0}' ist für Quelle und Ziel Ihrer Aktion identisch.", srcZvAktennummer.AsAnzeige)
                Return False
            End If

            Dim destFoko As Forderungskonto = Nothing
            ' Exists is checked first because CreateFoko refuses numbers that already exist, and
            ' Load fails for numbers that do not.
            If Not Exists(destZvAktennummer) Then
                If Not CreateFoko(destZvAktennummer, destFoko, errorText) Then
                    Return False
                End If
            ElseIf Not _ioManager.Load(destZvAktennummer, destFoko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                Return False
            End If

            Dim srcFoko As Forderungskonto = Nothing
            If Not _ioManager.Load(srcZvAktennummer, srcFoko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                Return False
            End If

            ' The merged list is sorted after the append, so the destination's Buchungen end up in
            ' their sort order instead of source bookings trailing at the end.
            destFoko.Buchungen.AddRange(srcFoko.Buchungen)
            destFoko.Buchungen.Sort()
            Return Save(destFoko, errorText)
        End Function

        ''' <summary>
        ''' Creates a new account as a copy of an existing one. Unlike CopyBuchungen, this method
        ''' fails when the destination already exists, so it never merges into or overwrites another
        ''' account.
        ''' </summary>
        Public Function CopyFoko(srcZvAktennummer As ZvAktennummer, destZvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean Implements IFokoManager.CopyFoko
            errorText = ""
            If srcZvAktennummer = destZvAktennummer Then
                errorText = String.Format("Die Kontonummer '{0}' ist für Quelle und Ziel Ihrer Aktion identisch.", srcZvAktennummer.AsAnzeige)
                Return False
            End If
            ' This check comes before loading the source, so a taken destination number costs no
            ' load.
            If Exists(destZvAktennummer) Then
                errorText = String.Format("Das Zielforderungskonto '{0}' existiert bereits!", destZvAktennummer.AsAnzeige)
                Return False
            End If

            Dim srcFoko As Forderungskonto = Nothing
            Dim destFoko As Forderungskonto = Nothing
            If Not _ioManager.Load(srcZvAktennummer, srcFoko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                Return False
            End If

            ' The same Aktenindex means both numbers belong to the same Akte. In that case the
            ' whole source account is cloned and only its number changes, so the Akte data does
            ' not need to be read again.
            If srcZvAktennummer.AsAktenindex = destZvAktennummer.AsAktenindex Then
                destFoko = DirectCast(srcFoko.Clone(), Forderungskonto)
                destFoko.ZvAktennummer = destZvAktennummer
                ' Updates the number inside the Stammdaten too; otherwise the clone would keep the
                ' source number there while ZvAktennummer points to the destination.
                destFoko.Stammdaten.Assign(destZvAktennummer)
            Else
                ' A different Akte needs a freshly created account, so that Akte-dependent data
                ' comes from the destination's Akte. Only Stammdaten and Buchungen are copied over
                ' afterwards.
                If Not CreateFoko(destZvAktennummer, destFoko, errorText) Then
                    Return False
                End If
                destFoko.Stammdaten.Assign(srcFoko.Stammdaten)
                ' Runs after Stammdaten were copied from the source, so the destination number is
                ' applied last and is not replaced by the copy.
                destFoko.Stammdaten.Assign(destZvAktennummer)
                destFoko.Buchungen.Assign(srcFoko.Buchungen)
            End If

            ' Save performs the licence count for the new account. If saving fails, nothing is
            ' stored and the count is rolled back there.
            Return Save(destFoko, errorText)
        End Function

        ''' <summary>
        ''' Kept only for the interface. The error flag on Obsolete makes any compiled call to it a
        ''' build error. The string is parsed with TryParse, and a bad format is reported through
        ''' errorText instead of an exception.
        ''' </summary>
        <Obsolete("überladung mit ZvAktennummer verwenden", True)>
        Public Function CreateFoko(zvAktennummerString As String, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManager.CreateFoko
            _logger.Debug($"CreateFoko({zvAktennummerString})..")
            errorText = String.Empty

            Dim zvNummer As ZvAktennummer = Nothing
            If Not ZvAktennummer.TryParse(zvAktennummerString, zvNummer) Then
                errorText = $"Die Aktennummer ""{zvAktennummerString}"" hat ein falsches Format."
                _logger.Debug(errorText)
                Return False
            End If

            Return CreateFoko(zvNummer, foko, errorText)
        End Function

        ''' <summary>
        ''' Wraps the Aktennummer into a ZvAktennummer and uses the typed overload, so both paths
        ''' share the same checks.
        ''' </summary>
        Public Function CreateFoko(aktennummer As Aktennummer, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManager.CreateFoko
            Return CreateFoko(New ZvAktennummer(aktennummer), foko, errorText)
        End Function

        ''' <summary>
        ''' Builds an in-memory account from the Akte data and returns it through foko without
        ''' saving it. Callers must call Save to store it. The method fails when the account already
        ''' exists, when the Akte cannot be read, or when the Akte has no Aktennummer.
        ''' </summary>
        Public Function CreateFoko(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManager.CreateFoko
            If Exists(zvAktennummer) Then
                errorText = $"Das Forderungskonto ""{zvAktennummer}"" existiert bereits."
                _logger.Debug(errorText)
                Return False
            End If

            Dim akteNr As Aktennummer = zvAktennummer.Aktennummer
            ' Only the Akte with all its participants is read here; the account itself has nothing
            ' stored yet.
            Dim akte As galvolin.stm.clsAkte = AktenUtils.LoadAkte(akteNr, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlleAktenBeteiligten)
            If akte Is Nothing Then
                errorText = $"Die Akte ""{akteNr}"" konnte nicht gelesen werden."
                _logger.Debug(errorText)
                Return False
            End If

            ' An Akte object with an empty sAktennummer counts as not created. The collected
            ' errors of the Akte are written to the log so the cause can be found later.
            If String.IsNullOrEmpty(akte.sAktennummer) Then
                errorText = $"Fehler beim Lesen der Akte ""{akteNr}"". Die Akte ist nicht angelegt."
                _logger.Debug(errorText)
                For Each fehler As galvolin.stm.clsError In akte.colError
                    _logger.ErrorFormat("{0} in {1}", fehler.Description, fehler.sProgrammfunktion)
                Next
                Return False
            End If

            ' A caller-supplied account object is reused and re-initialised in place, so any data
            ' it held before is overwritten by Init and Assign.
            If foko Is Nothing Then
                foko = New Forderungskonto(ZvSettings, MahnverfahrenSettings)
            End If
            ' Init with the number must run before Assign(akte), so the account has its identity
            ' before the Akte data is applied.
            foko.Init(zvAktennummer, False)
            foko.Assign(akte)
            _logger.Debug("CreateFoko..done")
            Return True
        End Function

        ''' <summary>
        ''' Converts the string with GetFromFileControlFormat, unlike CreateFoko, which validates
        ''' with TryParse.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function ErmittleFokoGesamtforderung(zvAktennummerString As String, ByRef errorText As String) As Double Implements IFokoManager.ErmittleFokoGesamtforderung
            _logger.Debug($"ErmittleFokoGesamtforderung({zvAktennummerString})..")
            Return ErmittleFokoGesamtforderung(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), errorText)
        End Function

        ''' <summary>
        ''' Loads the full account and recalculates it as of today for display. It returns 0 when
        ''' the load fails and also when Recalc fails, so a result of 0 alone does not tell the
        ''' caller whether the claim is really zero. errorText tells them apart.
        ''' </summary>
        Public Function ErmittleFokoGesamtforderung(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Double Implements IFokoManager.ErmittleFokoGesamtforderung
            _logger.Debug($"ErmittleFokoGesamtforderung({zvAktennummer})..")

            Dim foko As Forderungskonto = Nothing
            If Not _ioManager.Load(zvAktennummer, foko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                _logger.Debug(errorText)
                Return 0
            End If

            Dim gesamtforderung As Double = 0
            ' Recalc uses the display status and today's date, so the total includes interest up
            ' to today.
            If foko.Recalc(ZvTypes.FokoStatusEnum.FokoAnzeigen, Date.Today, errorText) Then
                gesamtforderung = foko.Summe.Gesamtforderung
            End If
            _logger.Debug("ErmittleFokoGesamtforderung..done")
            Return gesamtforderung
        End Function

        ''' <summary>
        ''' Adds up the recalculated total claims of an account and, when asked, of its
        ''' sub-accounts. An account whose Recalc fails is left out of the sum. errorText then holds
        ''' the message of the last failure, which a later successful Recalc may or may not reset.
        ''' </summary>
        Public Function ErmittleFokoGesamtforderung(zvAktennummer As ZvAktennummer, inklusiveUnterkonten As Boolean, ByRef errorText As String) As Double Implements IFokoManager.ErmittleFokoGesamtforderung
            _logger.Debug($"ErmittleFokoGesamtforderung({zvAktennummer})..")
            Dim summe As Double = 0
            ' When the number already names a sub-account, only that sub-account is summed; the
            ' flag is ignored.
            If zvAktennummer.Unteraktennummer > 0 Then
                inklusiveUnterkonten = False
            End If

            ' Only participants of the Akte are read, not all data, which is enough for Recalc
            ' here.
            Dim fokos As IList(Of Forderungskonto) = _ioManager.LoadFokosFromList({zvAktennummer}, inklusiveUnterkonten, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlleAktenBeteiligten)
            For Each foko As Forderungskonto In fokos
                If foko.Recalc(ZvTypes.FokoStatusEnum.FokoAnzeigen, Date.Today, errorText) Then
                    summe += foko.Summe.Gesamtforderung
                End If
            Next
            _logger.Debug("ErmittleFokoGesamtforderung..done")
            Return summe
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function ErmittleBuchungsdatumVb(zvAktennummerString As String, ByRef errorText As String) As Date? Implements IFokoManager.ErmittleBuchungsdatumVb
            Return ErmittleBuchungsdatumVb(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), errorText)
        End Function

        ''' <summary>
        ''' Returns Nothing when loading fails. Otherwise the date comes from the account's own
        ''' ErmittleBuchungsdatumVb.
        ''' </summary>
        Public Function ErmittleBuchungsdatumVb(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Date? Implements IFokoManager.ErmittleBuchungsdatumVb
            Dim foko As Forderungskonto = Nothing
            If Not _ioManager.Load(zvAktennummer, foko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                Return Nothing
            End If
            Return foko.ErmittleBuchungsdatumVb()
        End Function

        ''' <summary>
        ''' Returns 0 when no finance account for expenses is configured.
        ''' </summary>
        Public Function GetFinanzkonto() As Integer Implements IFokoManager.GetFinanzkonto
            Return If(ZvSettings.Values.ZvFinanzkontoFuerAuslagen?.Nummer, 0)
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("", True)>
        Public Function ErmittleAdressnummerGläubiger1(zvAktennummerString As String, ByRef errorText As String) As Integer Implements IFokoManager.ErmittleAdressnummerGläubiger1
            _logger.Debug($"ErmittleAdressnummerGläubiger1({zvAktennummerString})..")
            Return ErmittleAdressnummerGläubiger1(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), errorText)
        End Function

        ''' <summary>
        ''' Returns the address number of the first creditor in the Stammdaten. Both a failed load
        ''' and an account without creditors yield 0, so callers cannot tell these cases apart by
        ''' the result.
        ''' </summary>
        Public Function ErmittleAdressnummerGläubiger1(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Integer Implements IFokoManager.ErmittleAdressnummerGläubiger1
            _logger.Debug($"ErmittleAdressnummerGläubiger1({zvAktennummer})..")
            Dim foko As Forderungskonto = Nothing
            If Not _ioManager.Load(zvAktennummer, foko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText) Then
                _logger.Debug(errorText)
                Return 0
            ElseIf foko.Stammdaten.Gläubiger.Count > 0 Then
                Return foko.Stammdaten.Gläubiger(0).Adressnummer
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Drafts are handled by ZvDraftUtils directly, not by the IO manager.
        ''' </summary>
        Public Function DeleteDrafts(zvakte As ZvAktennummer) As OperationResult Implements IFokoManagerIO.DeleteDrafts
            Return IO.ZvDraftUtils.DeleteDrafts(zvakte)
        End Function

        Private ReadOnly Property EuroSymbol As String
            Get
                Return _euroSymbol.Value
            End Get
        End Property

        ''' <summary>
        ''' Creates the six summary rows in fixed order: Hauptforderungen, Hauptforderungszinsen,
        ''' Kostenzinsen, total costs, non-interest-bearing costs and interest-bearing costs.
        ''' ChangeStatistik and FillSaldenStatistics address the rows by position 0 to 5, so this
        ''' order must not change.
        ''' </summary>
        Private Function CreateSaldenstatistik() As IList(Of FokoSaldenstatistik)
            Dim liste As New List(Of FokoSaldenstatistik)
            For i As Integer = 0 To 5
                liste.Add(New FokoSaldenstatistik)
            Next
            liste(0).Forderungsart = "Hauptforderungen"
            liste(1).Forderungsart = "Hauptforderungszinsen"
            liste(2).Forderungsart = "Kostenzinsen"
            liste(3).Forderungsart = "Kosten (gesamt)"
            liste(4).Forderungsart = "Unverzinsliche Kosten"
            liste(5).Forderungsart = "Verzinsliche Kosten"
            Return liste
        End Function

        ''' <summary>
        ''' Returns the paid share as a fraction of the initial amount. For example, an initial 1000
        ''' with 250 still open gives 1 - 250/1000 = 0.75. A zero or negative initial amount gives 0
        ''' instead of a division. When more is open than was owed at first, the result is negative.
        ''' </summary>
        Private Function GetZahlungsquote(anfangsbetrag As Double, offenerBetrag As Double) As Double
            If anfangsbetrag <= 0 Then Return 0

            Return 1 - offenerBetrag / anfangsbetrag
        End Function

        ''' <summary>
        ''' The calculation date is the last valid date of the booking filter, or today when that is
        ''' empty. The title shows the Akte range of the filter.
        ''' </summary>
        Private Shared Sub InitSaldenView(ByRef salden As selvolio.zv.Foko.UI.SaldenView, filter As FokoSaldenFilter)
            Dim lastDate = filter.Buchungsfilter.LastValidDate
            Dim berechnungsdatum As Date = If(lastDate, Date.Today)

            salden = New selvolio.zv.Foko.UI.SaldenView(berechnungsdatum, filter)
            salden.Title = String.Format("Salden {0}-{1}", filter.AkteVon, filter.AkteBis)
        End Sub

        ''' <summary>
        ''' Used for lists that do not come from a filter. A filter is still created from a fixed
        ''' Aktennummer because SaldenView needs one. A title is set only when a shared client
        ''' address number is present; otherwise the view keeps its default title.
        ''' </summary>
        Private Shared Sub InitSaldenView(ByRef salden As selvolio.zv.Foko.UI.SaldenView, berechnungsdatum As Date?)
            Dim realBerechnungsdatum As Date = If(berechnungsdatum, Date.Today)

            Dim filter As New FokoSaldenFilter(New Aktennummer(1, 1970, 0))
            salden = New selvolio.zv.Foko.UI.SaldenView(realBerechnungsdatum, filter)


            ' The address is rendered with every optional part switched off, followed by the
            ' number in parentheses.
            If AdressnummerMandant.HasValue Then
                Dim adresse = selvolio.zv.Adressen.AdressenUtils.LoadAdresse(AdressnummerMandant.Value)
                salden.Title = String.Format("Saldliste für Mandant {0} ({1})",
                                             selvolio.zv.Adressen.AdressenUtils.AddressToString(adresse, False, False,
                                                                                               False, False, False,
                                                                                               False, False),
                                             AdressnummerMandant.Value)
            End If
        End Sub

        ''' <summary>
        ''' Builds only the display list. Nothing is passed for the export view, so the Internal
        ''' method skips all export rows.
        ''' </summary>
        Public Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, ByRef salden As UI.SaldenView,
                                          ByRef errorText As String) As FunctionResultType Implements IFokoManager.CreateSaldenliste
            If filter Is Nothing Then Throw New ArgumentNullException(NameOf(filter))

            InitSaldenView(salden, filter)

            Return CreateSaldenlisteInternal(cancelToken, filter, salden, Nothing, errorText)
        End Function

        ''' <summary>
        ''' Builds the display list and the export list in one pass over the same loaded accounts,
        ''' so both views hold the same accounts in the same order.
        ''' </summary>
        Public Function CreateSaldenliste(cancelToken As Threading.CancellationToken35, filter As FokoSaldenFilter, ByRef salden As UI.SaldenView,
                                          ByRef saldenExport As UI.SaldenView, ByRef errorText As String) _
                 As FunctionResultType Implements IFokoManager.CreateSaldenliste
            If filter Is Nothing Then Throw New ArgumentNullException(NameOf(filter))

            ' The Sachstand column is filled from the Akte in GetNewSaldenExportRow. The matching
            ' read flag is therefore added to the IO manager's read mode before loading. It stays
            ' set for later loads too.
            If filter.ZusatzfeldExport.HasFlag(Exportzusatzfelder.Sachstand) Then
                AktenLeseart = AktenLeseart Or galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAkteneinsatz
            End If

            ' Both views are recreated from the same filter, so any views the caller passed in are
            ' replaced.
            InitSaldenView(salden, filter)
            InitSaldenView(saldenExport, filter)

            Return CreateSaldenlisteInternal(cancelToken, filter, salden, saldenExport, errorText)
        End Function

        ''' <summary>
        ''' Erzeugt eine Saldenliste für eine einzelne Akte, wobei eine reine ZV-Aktennummer zurück gegeben wird (basiert auf Anwendungswunsch -> Salden / Drucken aus Maske HAUPTDATEN)
        ''' 
        ''' </summary>
        ''' <param name="salden">Objekt, dass ausgewertet werden kann, um die angeforderten Daten in einer Liste anzuzeigen</param>
        ''' <param name="gesamtsaldo">Der Gesamtsaldo der Akte als Rückgabe-Variable</param>
        Public Function CreateSaldenlisteFromZvAktennummer(zvakte As ZvAktennummer, berechnungsdatum As Date?, ByRef salden As UI.SaldenView,
                                                           ByRef gesamtsaldo As Decimal, ByRef errorText As String) As FunctionResultType Implements IFokoManager.CreateSaldenlisteFromZvAktennummer
            ' Lists one Akte together with all its sub-accounts and returns their summed total
            ' claim through gesamtsaldo. No export view is built.
            errorText = String.Empty
            InitSaldenView(salden, berechnungsdatum)

            Return CreateSaldenlisteFromZvAktennummerInternal(zvakte, berechnungsdatum, salden, gesamtsaldo, errorText)
        End Function

        ''' <summary>
        ''' Lists accounts the caller has already loaded instead of loading them through a filter.
        ''' Both views get the same calculation date, or today when it is missing.
        ''' </summary>
        Public Function CreateSaldenlisteFromFokoList(cancelToken As Threading.CancellationToken35, fokos As IList(Of Forderungskonto), berechnungsdatum As Date?, ByRef salden As UI.SaldenView,
                                          ByRef saldenExport As UI.SaldenView, ByRef errorText As String) _
                As FunctionResultType Implements IFokoManager.CreateSaldenlisteFromFokoList
            InitSaldenView(salden, berechnungsdatum)
            InitSaldenView(saldenExport, berechnungsdatum)

            Return CreateSaldenlisteFromFokosInternal(cancelToken, fokos, berechnungsdatum, salden, saldenExport, errorText)
        End Function
        ''' <summary>
        ''' Walks the given accounts in order, recalculates each as of the calculation date, and
        ''' adds a display row and an export row for each. Unlike the other Internal methods, an
        ''' exception from Recalc is not caught here and reaches the caller. Cancellation stops the
        ''' walk and makes the result NotAllRead, while the rows added so far remain in the views.
        ''' </summary>
        Private Function CreateSaldenlisteFromFokosInternal(cancelToken As Threading.CancellationToken35, fokos As IList(Of Forderungskonto), berechnungsdatum As Date?, ByRef salden As UI.SaldenView,
                                          ByRef saldenExport As UI.SaldenView, ByRef errorText As String) _
                As FunctionResultType
            ' The counters are instance fields shared by all list runs. They are reset here so
            ' that numbering starts at 1 and the statistics cover only this run.
            _fokoNr = 1
            _anzahlBuchungenSumme = 0
            _anzahlBuchungenMax = 0
            _anzahlKonten = 0
            _raKostenSumme = 0
            _zahlungen = 0
            errorText = String.Empty

            ' The header row must be the first row in Fokos, because SaldenAddRow compares new
            ' accounts with the last row and treats a header row as a reason to start a new row.
            SaldenHeader(salden)

            If saldenExport IsNot Nothing Then
                SaldenExportHeader(saldenExport)
            End If

            ' Six empty summary rows, filled as accounts are processed.
            Dim statistik As IList(Of FokoSaldenstatistik) = CreateSaldenstatistik()
            ' The calculation date is used both for Recalc and as the upper limit of the payments
            ' that go into Hebungen.
            Dim berechnungsdatumReal = If(berechnungsdatum.HasValue, berechnungsdatum.Value, Date.Today)

            ' The year window for the export's payment column runs from 1 January of the
            ' calculation year through the calculation date itself.
            Dim vonJahr = New DateTime(berechnungsdatumReal.Year, 1, 1)
            Dim bisJahr = berechnungsdatumReal

            ' Anm: verwende zahlungstypen als whitelist, damit instabile eingaben auf der foko (datum eingabe, aber leerer buchungstext) nicht beachtet werden müssen

            For Each foko As Forderungskonto In fokos
                ' Cancellation is checked before each account, so the account being processed is
                ' always finished before the loop stops.
                If cancelToken.IsCancellationRequested Then Exit For

                'Bedingung, ob überhaupt eine sichtbare Buchung vorliegt.
                'Ansonsten wird ein Forderungskonto in die Saldenliste aufgenommen, das vom Sachbearbeiter so eingestellt wurde, dass es nicht enthalten sein soll.
                If foko.Buchungen.All(Function(buchung) Not buchung.IsSichtbar) Then
                    ' All returns True for an empty booking list, so accounts without any bookings
                    ' are skipped as well.
                    Continue For
                End If

                ' Progress uses the number of accounts already listed, not the loop position, so
                ' skipped accounts are not counted in the progress.
                DoProgress(_fokoNr, fokos.Count, String.Format("Berechne Forderungskonto {0}", foko.ZvAktennummer.AsAnzeige))

                ' A failed Recalc is only logged. The account is still listed with whatever sums
                ' it holds after the failed calculation.
                If Not foko.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, berechnungsdatumReal, errorText) Then
                    _logger.Error(errorText)
                End If
                ' Rows are never merged here, because per-Akte merging is not requested for a
                ' given list of accounts.
                SaldenAddRow(salden, foko, False)

                ' Berechnung der Zahlungssalden
                Dim fokoBuchungen = From buchung In foko.Buchungen Where
                                        buchung.Buchungsdatum.HasValue AndAlso
                                        buchung.Buchungsdatum.Value <= berechnungsdatumReal AndAlso
                                        Not buchung.Storniert AndAlso
                                        _zahlungstypen.Contains(buchung.Buchungsart)

                ' Each payment booking dated on or before the calculation date that is not
                ' cancelled is passed to Hebungen with its date and amount.
                For Each buchung In fokoBuchungen
                    salden.Hebungen.Add(buchung.Buchungsdatum.Value, buchung.Betrag)
                Next

                ' Incremented after SaldenAddRow, because GetNewSaldenRow prints _fokoNr as the
                ' row number of the account being added.
                _anzahlKonten += 1
                _fokoNr += 1

                ' The export uses the calculation year as its payment window and no special number
                ' format.
                If saldenExport IsNot Nothing Then
                    SaldenExportAddRow(saldenExport, foko, vonJahr, bisJahr, AktennummernFormat.Keine, False)
                End If

                ' Every listed account adds to the summary rows, whether or not its Recalc
                ' succeeded.
                ChangeStatistik(statistik, foko)

                ' The booking count is read twice, once for the sum and once for the maximum, so
                ' both use the same definition of a counted booking.
                _anzahlBuchungenSumme += foko.Buchungen.CountBuchungenSaldenliste
                _anzahlBuchungenMax = Math.Max(_anzahlBuchungenMax, foko.Buchungen.CountBuchungenSaldenliste)
                _raKostenSumme += foko.Summe.SummeRaKosten
                _zahlungen += foko.Summe.SummeZahlungen


            Next

            ' The quota can only be computed after all accounts have been added, because it
            ' compares the summed initial and open amounts.
            For zeile As Integer = 0 To 5
                statistik(zeile).Zahlungsquote = GetZahlungsquote(statistik(zeile).AnfänglicheBeträge, statistik(zeile).OffeneBeträge)
            Next


            ' A header and six data rows go into Summen, and each amount is formatted with
            ' thousands grouping and two decimals.
            salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.HeaderRow, New ZvUi.UiColumn("Forderungsart", HorizontalAlignment.Left), New ZvUi.UiColumn("Anfängliche Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Gezahlte Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Offene Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Zahlungsquote", HorizontalAlignment.Right)))
            For Each zeile In statistik
                ' When cancelled, the summary table stops after the header or after the rows
                ' already written, but the statistics below are still filled.
                If cancelToken.IsCancellationRequested Then Exit For

                salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(zeile.Forderungsart, HorizontalAlignment.Left), New ZvUi.UiColumn(zeile.AnfänglicheBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.GezahlteBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.OffeneBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.Zahlungsquote.ToString("#0.00 %"), HorizontalAlignment.Right)))
            Next

            ' FillSaldenStatistics divides by the account and booking counters gathered above.
            FillSaldenStatistics(salden, statistik)
            ' Cancellation is reported after the views are filled, so callers can still show the
            ' partial list.
            If cancelToken.IsCancellationRequested Then
                Return FunctionResultType.NotAllRead
            Else
                Return FunctionResultType.AllRead
            End If

        End Function

        ''' <summary>
        ''' Loads the Akte's account together with all its sub-accounts and lists them like the
        ''' other Internal methods. It also sums each listed account's total claim into gesamtsaldo
        ''' as a Decimal. This run offers no cancellation, and the result is AllRead unless loading
        ''' returned Nothing.
        ''' </summary>
        Private Function CreateSaldenlisteFromZvAktennummerInternal(zvakte As ZvAktennummer, berechnungsdatum As Date?, ByRef salden As UI.SaldenView,
                                          ByRef gesamtsaldo As Decimal, ByRef errorText As String) As FunctionResultType
            ' Reset first, so the output parameter holds 0 even when loading aborts.
            gesamtsaldo = 0

            _fokoNr = 1
            _anzahlBuchungenSumme = 0
            _anzahlBuchungenMax = 0
            _anzahlKonten = 0
            _raKostenSumme = 0
            _zahlungen = 0
            errorText = String.Empty

            SaldenHeader(salden)

            Dim fokos As IList(Of Forderungskonto) = Nothing
            ' Progress events of the IO manager are forwarded while loading. The handler is
            ' removed in Finally, so an exception does not leave it attached; a leftover handler
            ' would forward events of later operations twice.
            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            Try
                ' The flag asks for all sub-accounts of the Akte, and only the Akte participants
                ' are read.
                fokos = _ioManager.LoadFokosFromList({zvakte}, True, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlleAktenBeteiligten)
                ' A Nothing result means the load was aborted. The Finally block still detaches
                ' the handler before the method returns.
                If fokos Is Nothing Then
                    Return FunctionResultType.Abbruch
                End If
            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
            End Try

            Dim statistik As IList(Of FokoSaldenstatistik) = CreateSaldenstatistik()
            ' The year window of 1 January through the calculation date is computed as in the
            ' other list builders, but this run builds no export rows.
            Dim berechnungsdatumReal As Date = If(berechnungsdatum, Date.Today)

            Dim vonJahr = New DateTime(berechnungsdatumReal.Year, 1, 1)
            Dim bisJahr = berechnungsdatumReal

            ' Anm: verwende zahlungstypen als whitelist, damit instabile eingaben auf der foko (datum eingabe, aber leerer buchungstext) nicht beachtet werden müssen

            For i As Integer = 0 To fokos.Count - 1
                ' An exception from Recalc is logged and the account is skipped completely: it
                ' gets no row, no counter change and no share of gesamtsaldo.
                Dim foko = fokos(i)

                'Bedingung, ob überhaupt eine sichtbare Buchung vorliegt.
                'Ansonsten wird ein Forderungskonto in die Saldenliste aufgenommen, das vom Sachbearbeiter so eingestellt wurde, dass es nicht enthalten sein soll.
                If foko.Buchungen.All(Function(buchung) Not buchung.IsSichtbar) Then
                    ' Accounts without any visible booking are skipped, including accounts with no
                    ' bookings at all.
                    Continue For
                End If

                Try
                    If Not foko.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, berechnungsdatumReal, errorText) Then
                        _logger.Error(errorText)
                    End If
                Catch ex As Exception
                    _logger.Error($"Fehler beim Berechnen des Fokos {foko.ZvAktennummer.AsAnzeige} für die Saldenliste", ex)
                    Continue For
                End Try

                ' Progress here uses the loop position i, so skipped accounts still advance the
                ' bar.
                DoProgress(i, fokos.Count, "Berechne Forderungskonten...")
                ' Rows are not merged per Akte here. Each account, sub-accounts included, gets its
                ' own row.
                SaldenAddRow(salden, foko, False)

                ' Berechnung der Zahlungssalden
                Dim fokoBuchungen = From buchung In foko.Buchungen Where
                                                                buchung.Buchungsdatum.HasValue AndAlso
                                                                buchung.Buchungsdatum.Value <= berechnungsdatumReal AndAlso
                                                                Not buchung.Storniert AndAlso
                                                                _zahlungstypen.Contains(buchung.Buchungsart)

                For Each buchung In fokoBuchungen
                    salden.Hebungen.Add(buchung.Buchungsdatum.Value, buchung.Betrag)
                Next

                _anzahlKonten += 1
                _fokoNr += 1

                ChangeStatistik(statistik, foko)

                _anzahlBuchungenSumme += foko.Buchungen.CountBuchungenSaldenliste
                _anzahlBuchungenMax = Math.Max(_anzahlBuchungenMax, foko.Buchungen.CountBuchungenSaldenliste)
                _raKostenSumme += foko.Summe.SummeRaKosten
                _zahlungen += foko.Summe.SummeZahlungen

                ' Only accounts that were listed add to gesamtsaldo. The Double total is converted
                ' with CDec for each account before it is added.
                gesamtsaldo += CDec(foko.Summe.Gesamtforderung)



            Next

            ' Computed after the loop, because the quota needs the complete sums.
            For zeile As Integer = 0 To 5
                statistik(zeile).Zahlungsquote = GetZahlungsquote(statistik(zeile).AnfänglicheBeträge, statistik(zeile).OffeneBeträge)
            Next


            ' The summary table has the same layout as in the other list builders.
            salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.HeaderRow, New ZvUi.UiColumn("Forderungsart", HorizontalAlignment.Left), New ZvUi.UiColumn("Anfängliche Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Gezahlte Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Offene Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Zahlungsquote", HorizontalAlignment.Right)))
            For Each zeile In statistik
                salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(zeile.Forderungsart, HorizontalAlignment.Left), New ZvUi.UiColumn(zeile.AnfänglicheBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.GezahlteBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.OffeneBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.Zahlungsquote.ToString("#0.00 %"), HorizontalAlignment.Right)))
            Next

            ' Fills the statistics block from the counters gathered in the loop.
            FillSaldenStatistics(salden, statistik)
            ' AllRead is returned even when some accounts were skipped because of Recalc
            ' exceptions; those exceptions appear only in the log.
            Return FunctionResultType.AllRead
        End Function

        ''' <summary>
        ''' Filter-driven list builder used by both public CreateSaldenliste overloads. It loads the
        ''' accounts with LoadBulk, optionally keeps only accounts without bookings in a recent
        ''' period, recalculates each account with its own calculation date from the booking filter,
        ''' and can merge the rows of one Akte when SaldierungAktenbezogen is set.
        ''' </summary>
        Private Function CreateSaldenlisteInternal(cancelToken As Threading.CancellationToken35,
                                                   filter As FokoSaldenFilter, ByRef salden As UI.SaldenView,
                                                   ByRef saldenExport As UI.SaldenView, ByRef errorText As String) _
                As FunctionResultType
            _fokoNr = 1
            _anzahlBuchungenSumme = 0
            _anzahlBuchungenMax = 0
            _anzahlKonten = 0
            _raKostenSumme = 0
            _zahlungen = 0
            errorText = String.Empty

            SaldenHeader(salden)

            If saldenExport IsNot Nothing Then
                SaldenExportHeader(saldenExport)
            End If

            ' Loading goes straight to the IO manager, so the read mode set through AktenLeseart
            ' applies. Only the progress event is forwarded here, not ErrorOccurred.
            Dim fokos As IList(Of Forderungskonto) = Nothing
            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            Try
                ' The cancel token is passed on, so the load itself can stop early. A Nothing
                ' result ends the run as Abbruch after the header rows were written.
                fokos = _ioManager.LoadBulk(cancelToken, filter, errorText)
                If fokos Is Nothing Then
                    Return FunctionResultType.Abbruch
                End If
            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
            End Try

            Dim statistik As IList(Of FokoSaldenstatistik) = CreateSaldenstatistik()

            ' Without the KontoOhneBuchung filter, the cutoff stays at the largest possible date.
            ' No account is then excluded by date, and every dated payment counts for Hebungen.
            Dim letzterTag As DateTime = DateTime.MaxValue
            ' Sets the latest last-booking date an account may have and still be listed. Only
            ' accounts that had no booking during the chosen period remain.
            If filter.KontoOhneBuchung Then
                Select Case filter.KontoOhneBuchungZeitraum
                    Case FokoFilter.ZeitraumOhneBuchungTyp.Tage
                        ' For example, with 10 days the cutoff is today minus 11 days. An account
                        ' last booked 5 days ago is dropped, and one last booked 20 days ago
                        ' stays.
                        letzterTag = Date.Today.AddDays(-filter.KontoOhneBuchungZeit - 1)
                    Case FokoFilter.ZeitraumOhneBuchungTyp.Wochen
                        ' For example, with 2 weeks the cutoff is today minus 2 * 7 + 1 = 15 days.
                        letzterTag = Date.Today.AddDays(-filter.KontoOhneBuchungZeit * 7 - 1)
                    Case FokoFilter.ZeitraumOhneBuchungTyp.Monate
                        ' For example, with 3 months the cutoff is three calendar months back and
                        ' then one more day.
                        letzterTag = Date.Today.AddMonths(-filter.KontoOhneBuchungZeit).AddDays(-1)
                End Select
            End If
            ' Window for the export's payment-sum column. For BisHeute it runs from 1 January of
            ' the current year with no upper limit; otherwise from 1 January of the filter's end
            ' date's year through that end date.
            Dim vonJahr As Date, bisJahr As Date
            If filter.Buchungsfilter.Zeitoption = DatumFilter.Zeitoptionen.BisHeute Then
                vonJahr = New DateTime(Date.Today.Year, 1, 1)
                bisJahr = DateTime.MaxValue

            Else
                ' The view was created from the same filter in InitSaldenView, so this reads the
                ' same booking filter as the outer condition.
                Dim bis As DateTime = If(salden.Filter.Buchungsfilter.Zeitoption <> DatumFilter.Zeitoptionen.BisHeute,
                                         salden.Filter.Buchungsfilter.Bis.Value, Date.Today)
                vonJahr = New DateTime(bis.Year, 1, 1)
                bisJahr = bis
            End If


            ' Anm: verwende zahlungstypen als whitelist, damit instabile eingaben auf der foko (datum eingabe, aber leerer buchungstext) nicht beachtet werden müssen


            For i As Integer = 0 To fokos.Count - 1
                ' Cancellation is checked before each account. The accounts listed so far stay in
                ' the views, and the result becomes NotAllRead.
                If cancelToken.IsCancellationRequested Then
                    Exit For
                End If

                ' Accounts are processed in the order LoadBulk returns them. The per-Akte merge
                ' below only joins neighbouring accounts, so it relies on this order keeping one
                ' Akte's accounts together.
                Dim foko = fokos(i)

                'Bedingung, ob überhaupt eine sichtbare Buchung vorliegt.
                'Ansonsten wird ein Forderungskonto in die Saldenliste aufgenommen, das vom Sachbearbeiter so eingestellt wurde, dass es nicht enthalten sein soll.
                If foko.Buchungen.All(Function(buchung) Not buchung.IsSichtbar) Then
                    ' Accounts with no visible booking are skipped, including accounts without any
                    ' bookings.
                    Continue For
                End If

                'nun muss das Berechnungsdatum ermittelt werden
                Dim berechnungsdatum As Date = filter.Buchungsfilter.GetBerechnungsdatum(foko)

                ' Each account may get its own calculation date from the booking filter, so
                ' accounts in one list can be valued at different dates.
                Try
                    If Not foko.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, berechnungsdatum, errorText) Then
                        _logger.Error(errorText)
                    End If
                Catch ex As Exception
                    ' An exception during Recalc is logged and the account is skipped without a
                    ' row or any counting.
                    _logger.Error($"Fehler beim Berechnen des Fokos {foko.ZvAktennummer.AsAnzeige} für die Saldenliste", ex)
                    Continue For
                End Try

                ' The date filter is applied after Recalc, so the account's last booking date is
                ' read after recalculation. With the default cutoff no account is skipped here.
                If foko.LetztesBuchungsdatum > letzterTag Then
                    Continue For
                End If

                ' Progress uses the loop position, so skipped accounts still advance the bar.
                DoProgress(i, fokos.Count, "Berechne Forderungskonten...")
                ' With SaldierungAktenbezogen, consecutive accounts of the same Akte are merged
                ' into one display row.
                SaldenAddRow(salden, foko, filter.SaldierungAktenbezogen)

                ' Berechnung der Zahlungssalden
                Dim fokoBuchungen = From buchung In foko.Buchungen Where
                                                                buchung.Buchungsdatum.HasValue AndAlso
                                                                buchung.Buchungsdatum.Value <= letzterTag AndAlso
                                                                Not buchung.Storniert AndAlso
                                                                _zahlungstypen.Contains(buchung.Buchungsart)
                ' The payment filter here uses the cutoff date from the KontoOhneBuchung filter,
                ' not the account's calculation date. Without that filter, every dated,
                ' non-cancelled payment of the account is added.
                For Each buchung In fokoBuchungen
                    salden.Hebungen.Add(buchung.Buchungsdatum.Value, buchung.Betrag)
                Next

                _anzahlKonten += 1
                _fokoNr += 1

                ' The export row uses the year window above, the filter's number format and the
                ' same merge setting as the display row.
                If saldenExport IsNot Nothing Then
                    SaldenExportAddRow(saldenExport, foko, vonJahr, bisJahr, filter.FormatAkteExport,
                                       filter.SaldierungAktenbezogen)
                End If

                ' Every listed account adds to the summary rows, whether its row was new or
                ' merged.
                ChangeStatistik(statistik, foko)

                _anzahlBuchungenSumme += foko.Buchungen.CountBuchungenSaldenliste
                _anzahlBuchungenMax = Math.Max(_anzahlBuchungenMax, foko.Buchungen.CountBuchungenSaldenliste)
                _raKostenSumme += foko.Summe.SummeRaKosten
                _zahlungen += foko.Summe.SummeZahlungen



            Next

            ' The quotas are computed only after all accounts have been summed.
            For zeile As Integer = 0 To 5
                statistik(zeile).Zahlungsquote = GetZahlungsquote(statistik(zeile).AnfänglicheBeträge,
                                                                  statistik(zeile).OffeneBeträge)
            Next


            ' Same summary layout as in the other list builders.
            salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.HeaderRow, New ZvUi.UiColumn("Forderungsart", HorizontalAlignment.Left), New ZvUi.UiColumn("Anfängliche Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Gezahlte Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Offene Beträge", HorizontalAlignment.Right), New ZvUi.UiColumn("Zahlungsquote", HorizontalAlignment.Right)))
            For Each zeile In statistik
                If cancelToken.IsCancellationRequested Then Exit For

                salden.Summen.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(zeile.Forderungsart, HorizontalAlignment.Left), New ZvUi.UiColumn(zeile.AnfänglicheBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.GezahlteBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.OffeneBeträge.ToString("#,###,##0.00"), HorizontalAlignment.Right), New ZvUi.UiColumn(zeile.Zahlungsquote.ToString("#0.00 %"), HorizontalAlignment.Right)))
            Next

            ' Filled even when the run was cancelled, so the statistics describe the accounts
            ' listed so far.
            FillSaldenStatistics(salden, statistik)

            ' NotAllRead tells the caller the list is incomplete.
            If cancelToken.IsCancellationRequested Then
                Return FunctionResultType.NotAllRead
            Else
                Return FunctionResultType.AllRead
            End If
        End Function

        ''' <summary>
        ''' Header of the display list. GetNewSaldenRow builds data rows with the same eight columns
        ''' in the same order, and SaldenAddRow refers to columns 1, 5, 6 and 7 by position.
        ''' </summary>
        Private Sub SaldenHeader(ByRef salden As UI.SaldenView)
            salden.Fokos.Add(New ZvUi.UiRow(ZvUi.RowType.HeaderRow, New ZvUi.UiColumn("Nr.", HorizontalAlignment.Right),
                New ZvUi.UiColumn("Foko", HorizontalAlignment.Right),
                New ZvUi.UiColumn("Ref.", HorizontalAlignment.Center),
                New ZvUi.UiColumn("Aktenkurzbezeichnung"),
                New ZvUi.UiColumn("Letzte Buchung", HorizontalAlignment.Left),
                New ZvUi.UiColumn("Gesamtforderung", HorizontalAlignment.Right),
                New ZvUi.UiColumn("Zahlungen", HorizontalAlignment.Right),
                New ZvUi.UiColumn("RA-Kosten", HorizontalAlignment.Right)))
        End Sub

        ''' <summary>
        ''' Adds one account's initial, paid and open amounts to the six summary rows. The row
        ''' positions follow CreateSaldenstatistik; the Summe fields used for each row must stay in
        ''' that order.
        ''' </summary>
        Private Sub ChangeStatistik(statistik As IList(Of FokoSaldenstatistik), foko As Forderungskonto)
            statistik(0).AnfänglicheBeträge += foko.Summe.SummeHauptforderungAnfangswert
            statistik(0).GezahlteBeträge += foko.Summe.SummeHauptforderungenGezahlt
            statistik(0).OffeneBeträge += foko.Summe.SummeHauptforderungen

            statistik(1).AnfänglicheBeträge += foko.Summe.SummeHauptforderungszinsenAnfangswert
            statistik(1).GezahlteBeträge += foko.Summe.SummeHauptforderungszinsenGezahlt
            statistik(1).OffeneBeträge += foko.Summe.SummeHauptforderungszinsen

            statistik(2).AnfänglicheBeträge += foko.Summe.SummeKostenzinsenAnfangswert
            statistik(2).GezahlteBeträge += foko.Summe.SummeKostenzinsenGezahlt
            statistik(2).OffeneBeträge += foko.Summe.SummeKostenzinsen

            statistik(3).AnfänglicheBeträge += foko.Summe.SummeKostenAnfangswert
            statistik(3).GezahlteBeträge += foko.Summe.SummeKostenGezahlt
            statistik(3).OffeneBeträge += foko.Summe.SummeKosten

            statistik(4).AnfänglicheBeträge += foko.Summe.SummeUnverzinslicheKostenAnfangswert
            statistik(4).GezahlteBeträge += foko.Summe.SummeUnverzinslicheKostenGezahlt
            statistik(4).OffeneBeträge += foko.Summe.SummeUnverzinslicheKosten

            statistik(5).AnfänglicheBeträge += foko.Summe.SummeVerzinslicheKostenAnfangswert
            statistik(5).GezahlteBeträge += foko.Summe.SummeVerzinslicheKostenGezahlt
            statistik(5).OffeneBeträge += foko.Summe.SummeVerzinslicheKosten
        End Sub

        ''' <summary>
        ''' Builds the header row of the export list. The order of the fixed columns must match
        ''' SaldenExportColumnIndizes and GetNewSaldenExportRow. The optional extra columns are
        ''' added in the same flag order that GetNewSaldenExportRow uses for the values.
        ''' </summary>
        Private Sub SaldenExportHeader(salden As UI.SaldenView)
            Dim bezeichnung = ""
            ' For BisHeute the last column is titled "Zahlungenab" followed by the current year.
            If salden.Filter.Buchungsfilter.Zeitoption = DatumFilter.Zeitoptionen.BisHeute Then
                bezeichnung = $"Zahlungenab{Date.Today.Year}"
            Else
                ' Otherwise the title is "Zahlungen", the year, "bis", the day and the abbreviated
                ' month name of the filter's end date, so the column name shows the payment window
                ' used by SaldenExportAddRow.
                Dim bezugdatum As Date = If(salden.Filter.Buchungsfilter.Zeitoption = DatumFilter.Zeitoptionen.BisHeute,
                                            Date.Today, salden.Filter.Buchungsfilter.Bis.Value)
                bezeichnung =
                    $"Zahlungen{bezugdatum.Year}bis{bezugdatum.Day}{MonthName(bezugdatum.Month, True)}"
            End If


            ' 33 fixed columns, positions 0 to 32. The last one carries the payment-window title
            ' built above.
            Dim columns = New List(Of ZvUi.UiColumn) From {
                    New ZvUi.UiColumn("Foko", HorizontalAlignment.Left),
                    New ZvUi.UiColumn("Referat", HorizontalAlignment.Left),
                    New ZvUi.UiColumn("Aktenkurzbezeichnung"),
                    New ZvUi.UiColumn("Letzte Buchung", HorizontalAlignment.Left),
                    New ZvUi.UiColumn("Gesamtforderung", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("Summe Zahlungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("Summe RA-Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("Anzahl Buchungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche Hauptforderungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche HFZinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche Kostenzinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche Gesamtkosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche unverz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("anfängliche verz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte Hauptforderungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte HFZinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte Kostenzinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte Gesamtkosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte unverz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("gezahlte verz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene Hauptforderungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene HFZinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene Kostenzinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene Gesamtkosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene unverz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("erlassene verz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene Hauptforderungen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene HFZinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene Kostenzinsen", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene Gesamtkosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene unverz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn("offene verz Kosten", HorizontalAlignment.Right),
                    New ZvUi.UiColumn(bezeichnung, HorizontalAlignment.Right)
                    }

            'Zusatzeinblendungen erkennen und hinzufügen
            Dim fokoFilter = salden.Filter
            ' A missing filter counts as no extra columns.
            Dim zusatzfelder = If(fokoFilter?.ZusatzfeldExport, Exportzusatzfelder.Keine)
            If zusatzfelder.HasFlag(Exportzusatzfelder.Aktenlangbezeichnung) Then
                columns.Add(New ZvUi.UiColumn("Aktenlangbezeichnung", HorizontalAlignment.Left))
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.BetreffMandant) Then
                columns.Add(New ZvUi.UiColumn("Betreff Mandant", HorizontalAlignment.Left))
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.BetreffGegner) Then
                columns.Add(New ZvUi.UiColumn("Betreff Gegner", HorizontalAlignment.Left))
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.Kontozusatzbezeichnung) Then
                columns.Add(New ZvUi.UiColumn("Kontozusatzbezeichnung", HorizontalAlignment.Left))
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.Sachstand) Then
                columns.Add(New ZvUi.UiColumn("Sachstand", HorizontalAlignment.Left))
            End If

            ' All columns become one header row in Fokos, which is also the view that
            ' SaldenExportAddRow later inspects for merging.
            salden.Fokos.Add(New ZvUi.UiRow(ZvUi.RowType.HeaderRow, columns))
        End Sub

        ''' <summary>
        ''' Reads a cell of a row as a numeric string for summing. Empty or non-numeric text yields
        ''' "0", so a merged total never fails on a blank cell.
        ''' </summary>
        Private Function GetColumnValueFromUiRow(row As ZvUi.UiRow, columnIndex As Integer) As String
            Dim strColValue = "0"
            If row.Columns.Count < columnIndex - 1 Then Return strColValue

            ' Column values are read by position, so the caller's index must follow the row layout
            ' of the view.
            strColValue = row.Columns.ElementAt(columnIndex).Value
            If String.IsNullOrEmpty(strColValue) Then
                Return "0"
            End If
            ' IsNumeric decides by the current culture, and the same culture is used later when
            ' CDbl converts the returned text.
            If Not IsNumeric(strColValue) Then
                Return "0"
            End If
            Return strColValue
        End Function

        ''' <summary>
        ''' Builds one display data row for an account. The Tag holds the account, so the UI can
        ''' reach it from the row.
        ''' </summary>
        Private Function GetNewSaldenRow(foko As Forderungskonto, saldierungAktenbezogen As Boolean) As ZvUi.UiRow
            ' A non-breaking space (character 160) joins the number and the file type, so the pair
            ' does not wrap apart in the display.
            Dim artKurz As String = Chr(160) & foko.Akte.sAktenArt
            ' With per-Akte merging, the column shows the plain Akte number instead of the account
            ' number. All accounts of one Akte then produce the same text, which SaldenAddRow uses
            ' to decide on merging.
            Dim akteString As String = If(saldierungAktenbezogen, foko.ZvAktennummer.AsAktennummer,
                                          foko.ZvAktennummer.AsAnzeige) & artKurz
            ' The row number is the current _fokoNr. The caller increments it only after adding
            ' the row, so numbering runs 1, 2, 3 across listed accounts.
            Return New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(_fokoNr.ToString),
                          New ZvUi.UiColumn(akteString, HorizontalAlignment.Right),
                          New ZvUi.UiColumn(foko.Akte.lReferat.ToString("00"), HorizontalAlignment.Center),
                          New ZvUi.UiColumn(If(_useLongAktenkurzbezeichnung, foko.Akte.sAktenkurzbezeichnung_1, foko.Akte.sAktenkurzbezeichnung)),
                          New ZvUi.UiColumn(GetLetzteBuchung(foko), HorizontalAlignment.Left),
                          New ZvUi.UiColumn(foko.Summe.Gesamtforderung.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                          New ZvUi.UiColumn(foko.Summe.SummeZahlungen.ToString("#,###,##0.00"), HorizontalAlignment.Right),
                          New ZvUi.UiColumn(foko.Summe.SummeRaKosten.ToString("#,###,##0.00"), HorizontalAlignment.Right)) With {.Tag = foko}

        End Function

        ''' <summary>
        ''' Returns Nothing for an empty view; otherwise the last row, which may be the header row.
        ''' </summary>
        Private Function GetLastSaldenRow(salden As UI.SaldenView) As ZvUi.UiRow
            Dim anzahlDatenZeilen = salden.Fokos.Count
            If anzahlDatenZeilen = 0 Then Return Nothing
            Return salden.Fokos(anzahlDatenZeilen - 1)
        End Function

        ''' <summary>
        ''' Adds an account to the display list. Without merging, every account gets its own row.
        ''' With merging, an account whose Akte text equals the previous data row's column 1 is
        ''' added into that row. For example, if the previous row shows a total of 1000.00 and this
        ''' account's total is 250.00, the cell then shows 1250.00 in the same format.
        ''' </summary>
        Private Sub SaldenAddRow(ByRef salden As UI.SaldenView, foko As Forderungskonto,
                                 saldierungAktenbezogen As Boolean)
            ' Merging only ever compares with the directly preceding row, so accounts of one Akte
            ' must arrive one after another to be combined.
            If saldierungAktenbezogen Then
                Dim artKurz As String = Chr(160) & foko.Akte.sAktenArt
                Dim akteString As String = foko.ZvAktennummer.AsAktennummer & artKurz

                ' A new row is started when there is no previous row, when the previous row is not
                ' a data row (for example the header), or when it belongs to another Akte.
                Dim previousRow = GetLastSaldenRow(salden)
                Dim buildNewRow As Boolean = False
                If previousRow Is Nothing Then
                    buildNewRow = True
                ElseIf previousRow.Format <> ZvUi.RowType.DataRow Then
                    buildNewRow = True
                ElseIf previousRow.Columns.ElementAt(1).Value <> akteString Then
                    'Die Zahlen sind hier Spaltenindexe
                    buildNewRow = True ' nicht aufsummieren, wenn Akte unterschiedlich oder nicht einmal die Akte vorhanden
                End If

                ' The new row uses the Akte number text, so the next account of the same Akte can
                ' match it.
                If buildNewRow Then
                    Dim lastRow = GetNewSaldenRow(foko, saldierungAktenbezogen)
                    salden.Fokos.Add(lastRow)
                    ' A sub-account that opens a new row is tagged, as is every row into which
                    ' another account was merged.
                    If foko.ZvAktennummer.IsUnterkonto Then
                        lastRow.Tagged = True
                    End If
                Else
                    ' Column 5 is the total claim, column 6 the payments and column 7 the RA
                    ' costs. The previous cell text is parsed and the account's value added to it.
                    previousRow.Tagged = True
                    ' The cells were written with thousands grouping, so CDbl must parse them back
                    ' under the same culture that formatted them.
                    Dim summe = foko.Summe.Gesamtforderung + CDbl(GetColumnValueFromUiRow(previousRow, 5))
                    Dim zahlungen = foko.Summe.SummeZahlungen + CDbl(GetColumnValueFromUiRow(previousRow, 6))
                    Dim rakosten = foko.Summe.SummeRaKosten + CDbl(GetColumnValueFromUiRow(previousRow, 7))

                    previousRow.Columns.ElementAt(5).Value = summe.ToString("#,###,##0.00")
                    previousRow.Columns.ElementAt(6).Value = zahlungen.ToString("#,###,##0.00")
                    previousRow.Columns.ElementAt(7).Value = rakosten.ToString("#,###,##0.00")
                End If
            Else

                ' Without merging, each account gets its own row with its full account number.
                salden.Fokos.Add(GetNewSaldenRow(foko, saldierungAktenbezogen))
            End If

        End Sub

        ''' <summary>
        ''' Adds an account to the export list, merging with the previous data row per Akte in the
        ''' same way as SaldenAddRow. The export row carries all 33 value columns and the optional
        ''' extra columns.
        ''' </summary>
        Private Sub SaldenExportAddRow(ByRef salden As UI.SaldenView, foko As Forderungskonto, datumZahlungssaldoLetztesJahrAnfang As Date, datumZahlungssaldoLetztesJahrEnde As Date, zvNrFormat As AktennummernFormat, saldierungAktenbezogen As Boolean)
            ' Sums the non-cancelled payment bookings whose date lies inside the window, both ends
            ' included. For example, with the window 1 January through 30 June, payments of 100 in
            ' March and 50 in August give 100.
            Dim zahlungssaldoLetztesJahr = (From buchung In foko.Buchungen Where _zahlungstypen.Contains(buchung.Buchungsart) AndAlso Not buchung.Storniert AndAlso buchung.Buchungsdatum.HasValue AndAlso
                                            buchung.Buchungsdatum.Value >= datumZahlungssaldoLetztesJahrAnfang AndAlso buchung.Buchungsdatum.Value <= datumZahlungssaldoLetztesJahrEnde).Sum(Function(buchung) buchung.Betrag)


            ' A non-breaking space (character 160) joins the number and the file type, as in the
            ' display rows.
            Dim artKurz As String = Chr(160) & foko.Akte.sAktenArt
            ' With merging, column 0 holds the Akte number and file type, so every account of one
            ' Akte produces the same text and can be matched.
            If saldierungAktenbezogen Then
                Dim zvakte As String = foko.ZvAktennummer.AsAktennummer & artKurz
                ' A header row or a different Akte starts a new row, exactly as in SaldenAddRow.
                Dim previousRow = GetLastSaldenRow(salden)
                Dim buildNewRow As Boolean = False
                If previousRow Is Nothing Then
                    buildNewRow = True
                ElseIf previousRow.Format <> ZvUi.RowType.DataRow Then
                    buildNewRow = True
                ElseIf previousRow.Columns.ElementAt(CInt(SaldenExportColumnIndizes.ZvAktenNummer)).Value <> zvakte Then
                    buildNewRow = True ' nicht aufsummieren, wenn unterschiedliche zvakte
                End If

                ' The new row's first column is set to the Akte text, so later accounts of the
                ' same Akte can match it.
                If buildNewRow Then
                    Dim lastrow = GetNewSaldenExportRow(foko, salden.Filter, zvakte, zahlungssaldoLetztesJahr)
                    salden.Fokos.Add(lastrow)

                    ' A sub-account that opens a row is tagged, as is every row that received
                    ' merged values.
                    If foko.ZvAktennummer.IsUnterkonto Then
                        lastrow.Tagged = True
                    End If
                Else
                    ' Adds this account's values into every numeric column of the previous row.
                    previousRow.Tagged = True
                    RefreshLastSaldenExportRow(previousRow, foko, zahlungssaldoLetztesJahr)
                End If
            Else
                ' Without merging, the first column shows the full account number, optionally
                ' reformatted.
                Dim zvakte As String = foko.ZvAktennummer.AsAnzeige
                ' In FuhuZvNummernFormat the parts before and after the first "/" are swapped; for
                ' a display text "A/B" the result is "B/A". A text without "/" makes IndexOf
                ' return -1, and the whole text then ends up repeated around the "/".
                If zvNrFormat = AktennummernFormat.FuhuZvNummernFormat Then
                    zvakte = zvakte.Substring(zvakte.IndexOf("/") + 1) & "/" & zvakte.Substring(0, zvakte.IndexOf("/"))
                End If
                zvakte = zvakte & artKurz
                ' Each unmerged account becomes its own row, even when its Akte equals that of the
                ' previous row.
                Dim lastrow = GetNewSaldenExportRow(foko, salden.Filter, zvakte, zahlungssaldoLetztesJahr)
                salden.Fokos.Add(lastrow)
            End If
        End Sub

        ''' <summary>
        ''' Adds an account's values into an existing export row. Columns 4 to 32 are each parsed,
        ''' increased by the account's value and written back in the same format. The booking count
        ''' is converted with CInt and written without decimals. Extra columns after 32 are not
        ''' touched and keep the first account's values.
        ''' </summary>
        Public Sub RefreshLastSaldenExportRow(ByRef row As ZvUi.UiRow, foko As Forderungskonto, zahlungssaldoLetztesJahr As Double)
            ' The read index 4 is the same cell as SaldenExportColumnIndizes.Gesamtforderung,
            ' which is written back just below. The following pairs use matching numbers in the
            ' same way.
            Dim summe_ez = foko.Summe.Gesamtforderung + CDbl(GetColumnValueFromUiRow(row, 4))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.Gesamtforderung)).Value = summe_ez.ToString("#,###,##0.00")

            Dim sum_zahlungen_ez = foko.Summe.SummeZahlungen + CDbl(GetColumnValueFromUiRow(row, 5))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeZahlungen)).Value = sum_zahlungen_ez.ToString("#,###,##0.00")

            Dim sum_rakosten_ez = foko.Summe.SummeRaKosten + CDbl(GetColumnValueFromUiRow(row, 6))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeRaKosten)).Value = sum_rakosten_ez.ToString("#,###,##0.00")

            ' The booking count cell was written without decimals, so it is converted with CInt,
            ' unlike the money columns.
            Dim anzahl_buchungen_ez = foko.Buchungen.CountBuchungenSaldenliste + CInt(GetColumnValueFromUiRow(row, 7))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.AnzahlBuchungen)).Value = anzahl_buchungen_ez.ToString()

            Dim summe_hfanfang_ez = foko.Summe.SummeHauptforderungAnfangswert + CDbl(GetColumnValueFromUiRow(row, 8))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungAnfangswert)).Value = summe_hfanfang_ez.ToString("#,###,##0.00")

            Dim summe_zinsenanfang_ez = foko.Summe.SummeHauptforderungszinsenAnfangswert + CDbl(GetColumnValueFromUiRow(row, 9))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungszinsenAnfangswert)).Value = summe_zinsenanfang_ez.ToString("#,###,##0.00")

            Dim summe_kostenzinsenanfang_ez = foko.Summe.SummeKostenzinsenAnfangswert + CDbl(GetColumnValueFromUiRow(row, 10))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKostenzinsenAnfangswert)).Value = summe_kostenzinsenanfang_ez.ToString("#,###,##0.00")

            Dim summe_kostenanfang_ez = foko.Summe.SummeKostenAnfangswert + CDbl(GetColumnValueFromUiRow(row, 11))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKostenAnfangswert)).Value = summe_kostenanfang_ez.ToString("#,###,##0.00")

            Dim summe_uvk_anfangEz = foko.Summe.SummeUnverzinslicheKostenAnfangswert + CDbl(GetColumnValueFromUiRow(row, 12))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeUnverzinslicheKostenAnfangswert)).Value = summe_uvk_anfangEz.ToString("#,###,##0.00")

            Dim summe_vk_anfangEz = foko.Summe.SummeVerzinslicheKostenAnfangswert + CDbl(GetColumnValueFromUiRow(row, 13))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeVerzinslicheKostenAnfangswert)).Value = summe_vk_anfangEz.ToString("#,###,##0.00")

            Dim summe_hf_gez_ez = foko.Summe.SummeHauptforderungenGezahlt + CDbl(GetColumnValueFromUiRow(row, 14))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungenGezahlt)).Value = summe_hf_gez_ez.ToString("#,###,##0.00")

            Dim summe_forderungszinsen_gez_ez = foko.Summe.SummeHauptforderungszinsenGezahlt + CDbl(GetColumnValueFromUiRow(row, 15))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungszinsenGezahlt)).Value = summe_forderungszinsen_gez_ez.ToString("#,###,##0.00")

            Dim summe_kostenzinsen_gez_ez = foko.Summe.SummeKostenzinsenGezahlt + CDbl(GetColumnValueFromUiRow(row, 16))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKostenzinsenGezahlt)).Value = summe_kostenzinsen_gez_ez.ToString("#,###,##0.00")

            Dim summe_kosten_gez_ez = foko.Summe.SummeKostenGezahlt + CDbl(GetColumnValueFromUiRow(row, 17))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKostenGezahlt)).Value = summe_kosten_gez_ez.ToString("#,###,##0.00")

            Dim summe_uvk_gez_ez = foko.Summe.SummeUnverzinslicheKostenGezahlt + CDbl(GetColumnValueFromUiRow(row, 18))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeUnverzinslicheKostenGezahlt)).Value = summe_uvk_gez_ez.ToString("#,###,##0.00")

            Dim summe_vk_gez_ez = foko.Summe.SummeVerzinslicheKostenGezahlt + CDbl(GetColumnValueFromUiRow(row, 19))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeVerzinslicheKostenGezahlt)).Value = summe_vk_gez_ez.ToString("#,###,##0.00")

            Dim summe_hf_erl_ez = foko.Summe.SummeErlassenerHf + CDbl(GetColumnValueFromUiRow(row, 20))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerHf)).Value = summe_hf_erl_ez.ToString("#,###,##0.00")

            Dim summe_hfz_erl_ez = foko.Summe.SummeErlassenerHfZinsen + CDbl(GetColumnValueFromUiRow(row, 21))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerHfZinsen)).Value = summe_hfz_erl_ez.ToString("#,###,##0.00")

            Dim summe_kostenz_erl_ez = foko.Summe.SummeErlassenerKostenzinsen + CDbl(GetColumnValueFromUiRow(row, 22))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerKostenzinsen)).Value = summe_kostenz_erl_ez.ToString("#,###,##0.00")

            Dim summe_kosten_erl_ez = foko.Summe.SummeErlassenerKosten + CDbl(GetColumnValueFromUiRow(row, 23))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerKosten)).Value = summe_kosten_erl_ez.ToString("#,###,##0.00")

            Dim summe_uvk_erl_ez = foko.Summe.SummeErlassenerUnverzinslicherKosten + CDbl(GetColumnValueFromUiRow(row, 24))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerUnverzinslicherKosten)).Value = summe_uvk_erl_ez.ToString("#,###,##0.00")

            Dim summe_vk_erl_ez = foko.Summe.SummeErlassenerVerzinslicherKosten + CDbl(GetColumnValueFromUiRow(row, 25))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeErlassenerVerzinslicherKosten)).Value = summe_vk_erl_ez.ToString("#,###,##0.00")

            Dim summe_hf_ez = foko.Summe.SummeHauptforderungen + CDbl(GetColumnValueFromUiRow(row, 26))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungen)).Value = summe_hf_ez.ToString("#,###,##0.00")

            Dim summe_hfz_ez = foko.Summe.SummeHauptforderungszinsen + CDbl(GetColumnValueFromUiRow(row, 27))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeHauptforderungszinsen)).Value = summe_hfz_ez.ToString("#,###,##0.00")

            Dim summe_kostenz_ez = foko.Summe.SummeKostenzinsen + CDbl(GetColumnValueFromUiRow(row, 28))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKostenzinsen)).Value = summe_kostenz_ez.ToString("#,###,##0.00")

            Dim summe_kosten_ez = foko.Summe.SummeKosten + CDbl(GetColumnValueFromUiRow(row, 29))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeKosten)).Value = summe_kosten_ez.ToString("#,###,##0.00")

            Dim summe_uvk_ez = foko.Summe.SummeUnverzinslicheKosten + CDbl(GetColumnValueFromUiRow(row, 30))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeUnverzinslicheKosten)).Value = summe_uvk_ez.ToString("#,###,##0.00")

            Dim summe_vk_ez = foko.Summe.SummeVerzinslicheKosten + CDbl(GetColumnValueFromUiRow(row, 31))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.SummeVerzinslicheKosten)).Value = summe_vk_ez.ToString("#,###,##0.00")

            ' The payment-window sum passed in by SaldenExportAddRow goes into the last fixed
            ' column, 32.
            Dim zahlungssaldoLetztesJahr_ez = zahlungssaldoLetztesJahr + CDbl(GetColumnValueFromUiRow(row, 32))
            row.Columns.ElementAt(CInt(SaldenExportColumnIndizes.ZahlungssaldoLetztesJahr)).Value = zahlungssaldoLetztesJahr_ez.ToString("#,###,##0.00")
        End Sub

        ''' <summary>
        ''' Builds a new export data row. The value order must match SaldenExportColumnIndizes and
        ''' the header from SaldenExportHeader. Money values use thousands grouping and two
        ''' decimals, and the number column's text is supplied by the caller.
        ''' </summary>
        Private Function GetNewSaldenExportRow(foko As Forderungskonto, saldenFilter As FokoSaldenFilter, zvaktennr As String, zahlungssaldoLetztesJahr As Double) As ZvUi.UiRow

            'Werden hinzugefügt, so sie die Saldenfunktion durchlaufen und die letzte Spalte des Export definieren sollen
            Dim columnsList = New List(Of ZvUi.UiColumn) From {
            New ZvUi.UiColumn(zvaktennr) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Akte.lReferat.ToString("00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(If(_useLongAktenkurzbezeichnung, foko.Akte.sAktenkurzbezeichnung_1, foko.Akte.sAktenkurzbezeichnung)),
            New ZvUi.UiColumn(GetLetzteBuchung(foko)) With {.Alignment = HorizontalAlignment.Left},
            New ZvUi.UiColumn(foko.Summe.Gesamtforderung.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeZahlungen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeRaKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Buchungen.CountBuchungenSaldenliste.ToString) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungszinsenAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKostenzinsenAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKostenAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeUnverzinslicheKostenAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeVerzinslicheKostenAnfangswert.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungszinsenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKostenzinsenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKostenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeUnverzinslicheKostenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeVerzinslicheKostenGezahlt.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerHf.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerHfZinsen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerKostenzinsen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerUnverzinslicherKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeErlassenerVerzinslicherKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeHauptforderungszinsen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKostenzinsen.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeUnverzinslicheKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(foko.Summe.SummeVerzinslicheKosten.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right},
            New ZvUi.UiColumn(zahlungssaldoLetztesJahr.ToString("#,###,##0.00")) With {.Alignment = HorizontalAlignment.Right}}

            'Zusatzeinblendungen implementieren
            Dim zusatzfelder = If(saldenFilter?.ZusatzfeldExport, Exportzusatzfelder.Keine)

            ' The extra columns are appended in the same order as their headers in
            ' SaldenExportHeader, so each value lands under its title.
            If zusatzfelder.HasFlag(Exportzusatzfelder.Aktenlangbezeichnung) Then
                columnsList.Add(New ZvUi.UiColumn(foko.Akte.sAktenlangbezeichnung_1) With {.Alignment = HorizontalAlignment.Left})
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.BetreffMandant) Then
                ' Takes the first client participant of the Akte. Without one, the null parts
                ' count as empty in String.Join and the cell becomes an empty string after Trim.
                Dim strMandant = foko.Akte.colAktenbeteiligte.FirstOrDefault(Function(b) b.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.lng_Mandant)
                ' The three subject lines are joined with spaces. Trim removes the spaces left
                ' over when the outer lines are empty.
                Dim btMandant = String.Join(" ", strMandant?.sBetreffzeile1, strMandant?.sBetreffzeile2, strMandant?.sBetreffzeile3).Trim

                columnsList.Add(New ZvUi.UiColumn(btMandant) With {.Alignment = HorizontalAlignment.Left})
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.BetreffGegner) Then
                Dim strBtGegner = foko.Akte.colAktenbeteiligte.FirstOrDefault(Function(b) b.lBeteiligtenArt = galvolin.stm.RABeteiligtenArt.lng_Gegner)
                Dim btGegner = String.Join(" ", strBtGegner?.sBetreffzeile1, strBtGegner?.sBetreffzeile2, strBtGegner?.sBetreffzeile3).Trim
                columnsList.Add(New ZvUi.UiColumn(btGegner) With {.Alignment = HorizontalAlignment.Left})
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.Kontozusatzbezeichnung) Then
                ' The additional designation comes from the account's Stammdaten, not from the
                ' Akte.
                columnsList.Add(New ZvUi.UiColumn(foko.Stammdaten.Zusatzbezeichnung) With {.Alignment = HorizontalAlignment.Left})
            End If
            If zusatzfelder.HasFlag(Exportzusatzfelder.Sachstand) Then
                ' The status is read from the Akte. The column gets an empty string when none is
                ' returned.
                Dim sachstand = AktenUtils.GetSachstand(foko.Akte)
                columnsList.Add(New ZvUi.UiColumn(If(sachstand, "")) With {.Alignment = HorizontalAlignment.Left})
            End If

            ' The row has 33 fixed columns plus one column for each selected extra field.
            Return New ZvUi.UiRow(ZvUi.RowType.DataRow, columnsList)
        End Function
        ''' <summary>
        ''' Writes five statistics rows of nine columns each into a fixed grid: counts in columns 0
        ''' to 2, RA costs in columns 3 to 5, and claims and payments in columns 6 to 8. Everything
        ''' comes from the counters and summary rows of the current run.
        ''' </summary>
        Private Sub FillSaldenStatistics(salden As UI.SaldenView, statistik As IList(Of FokoSaldenstatistik))
            ' Only the first four summary rows are added: Hauptforderungen, their interest, cost
            ' interest and total costs. The rows for non-interest-bearing and interest-bearing
            ' costs are not included.
            Dim gesamtOffenEuro = statistik(0).OffeneBeträge + statistik(1).OffeneBeträge + statistik(2).OffeneBeträge + statistik(3).OffeneBeträge

            ' The first row shows the number of listed accounts and the open total; the second row
            ' below shows that total divided by the account count.
            salden.Statistics.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn("Konten"), New ZvUi.UiColumn(""), New ZvUi.UiColumn(_anzahlKonten.ToString, HorizontalAlignment.Right), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn("Gesamtforderung"), New ZvUi.UiColumn("Summe"), New ZvUi.UiColumn(AsEuro(gesamtOffenEuro), HorizontalAlignment.Right)))
            salden.Statistics.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn("pro Konto"), New ZvUi.UiColumn(AsEuro(gesamtOffenEuro / _anzahlKonten), HorizontalAlignment.Right)))

            salden.Statistics.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn("Buchungen"), New ZvUi.UiColumn("Summe"), New ZvUi.UiColumn(_anzahlBuchungenSumme.ToString, HorizontalAlignment.Right), New ZvUi.UiColumn("RA-Kosten"), New ZvUi.UiColumn("Summe"), New ZvUi.UiColumn(AsEuro(_raKostenSumme), HorizontalAlignment.Right), New ZvUi.UiColumn(""), New ZvUi.UiColumn(""), New ZvUi.UiColumn("")))
            salden.Statistics.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(""), New ZvUi.UiColumn("maximal"), New ZvUi.UiColumn(_anzahlBuchungenMax.ToString, HorizontalAlignment.Right), New ZvUi.UiColumn(""), New ZvUi.UiColumn("pro Konto"), New ZvUi.UiColumn(AsEuro(Math.Round(_raKostenSumme / _anzahlKonten, 2)), HorizontalAlignment.Right), New ZvUi.UiColumn("Zahlungen"), New ZvUi.UiColumn(""), New ZvUi.UiColumn(AsEuro(_zahlungen), HorizontalAlignment.Right)))
            ' The bookings per account are truncated, so 25 bookings over 4 accounts show as 6.
            ' The Zahlungsquote shown here is that of the Hauptforderungen row only.
            salden.Statistics.Add(New ZvUi.UiRow(ZvUi.RowType.DataRow, New ZvUi.UiColumn(""), New ZvUi.UiColumn("pro Konto"), New ZvUi.UiColumn(Math.Truncate(_anzahlBuchungenSumme / _anzahlKonten).ToString, HorizontalAlignment.Right), New ZvUi.UiColumn(""), New ZvUi.UiColumn("pro Buchung"), New ZvUi.UiColumn(AsEuro(Math.Round(_raKostenSumme / _anzahlBuchungenSumme, 2)), HorizontalAlignment.Right), New ZvUi.UiColumn("Zahlungsquote"), New ZvUi.UiColumn(""), New ZvUi.UiColumn(statistik(0).Zahlungsquote.ToString("#0.00 %"), HorizontalAlignment.Right)))

        End Sub

        ''' <summary>
        ''' Exports the balances of all accounts matching the filter through the standard salden
        ''' exporter. Each account is recalculated with its own calculation date from the booking
        ''' filter, the per-type totals are summed, and the complete list is passed to SaveSalden.
        ''' The Protokoll is created only when saving succeeds; otherwise the result is Abbruch and
        ''' protokoll is left unchanged.
        ''' </summary>
        Public Function PerformSaldenexport(filter As FokoSaldenFilter, ByRef protokoll As ZvUi.Protokoll, ByRef errorText As String) As SaldenResult Implements IFokoManager.PerformSaldenexport
            If filter Is Nothing Then Throw New ArgumentNullException(NameOf(filter))

            _logger.Debug($"PerformSaldenexport({filter})..")
            errorText = String.Empty
            Dim res As New SaldenResult

            ' A factory that returns no exporter means the function is not available; the empty
            ' result is returned with an error text.
            Dim saldenExporter = LibFactory.GetSaldenExporter(ZvTypes.ZvDatenSpeicherOrtEnum.Standard)
            If saldenExporter Is Nothing Then
                errorText = "Die Funktion wird nicht unterstützt."
                Return res
            End If

            ' The exporter is initialised before any accounts are loaded, so a failed
            ' initialisation costs no load.
            If Not saldenExporter.InitSalden(errorText) Then Return res

            ' With Datenpflege, older stored balances are removed using MaxSaldenLifetime before
            ' the new ones are saved.
            If filter.Datenpflege Then
                saldenExporter.DeleteSalden(MaxSaldenLifetime, errorText)
            End If

            Dim timer As New Stopwatch
            timer.Start()
            ' The token is created in the non-cancelled state and nothing here cancels it, so the
            ' load always runs to the end. LoadBulk2 also forwards progress and error events.
            Dim fokos = LoadBulk2(New Threading.CancellationToken35(False), filter, errorText)
            If fokos Is Nothing Then
                Return res
            End If

            ' Each claim type has four slots: 0 initial amounts, 1 paid amounts, 2 open amounts
            ' and 3 the payment quota, which is filled after saving.
            Dim values = New Dictionary(Of String, Double())
            values.Add("Hauptforderungen", New Double(3) {})
            values.Add("HF-Zinsen", New Double(3) {})
            values.Add("Kostenzinsen", New Double(3) {})
            values.Add("Gesamtkosten", New Double(3) {})
            values.Add("Unverzinsliche Kosten", New Double(3) {})
            values.Add("Verzinsliche Kosten", New Double(3) {})
            values.Add("Festgesetzte Kosten", New Double(3) {})

            ' Accounts are only summed here, not filtered. Every loaded account is passed to
            ' SaveSalden, including those whose Recalc failed.
            For i As Integer = 0 To fokos.Count() - 1
                Dim foko = fokos(i)
                ' Each account may get its own calculation date, as in CreateSaldenlisteInternal.
                Dim berechnungsdatum As Date = filter.Buchungsfilter.GetBerechnungsdatum(foko)
                ' Only successfully recalculated accounts are added to the totals.
                If foko.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, berechnungsdatum, errorText) Then
                    values("Hauptforderungen")(0) += foko.Summe.SummeHauptforderungAnfangswert
                    values("Hauptforderungen")(1) += foko.Summe.SummeHauptforderungenGezahlt
                    values("Hauptforderungen")(2) += foko.Summe.SummeHauptforderungen

                    values("HF-Zinsen")(0) += foko.Summe.SummeHauptforderungszinsenAnfangswert
                    values("HF-Zinsen")(1) += foko.Summe.SummeHauptforderungszinsenGezahlt
                    values("HF-Zinsen")(2) += foko.Summe.SummeHauptforderungszinsen

                    values("Kostenzinsen")(0) += foko.Summe.SummeKostenzinsenAnfangswert
                    values("Kostenzinsen")(1) += foko.Summe.SummeKostenzinsenGezahlt
                    values("Kostenzinsen")(2) += foko.Summe.SummeKostenzinsen

                    values("Gesamtkosten")(0) += foko.Summe.SummeKostenAnfangswert
                    values("Gesamtkosten")(1) += foko.Summe.SummeKostenGezahlt
                    values("Gesamtkosten")(2) += foko.Summe.SummeKosten

                    values("Unverzinsliche Kosten")(0) += foko.Summe.SummeUnverzinslicheKostenAnfangswert
                    values("Unverzinsliche Kosten")(1) += foko.Summe.SummeUnverzinslicheKostenGezahlt
                    values("Unverzinsliche Kosten")(2) += foko.Summe.SummeUnverzinslicheKosten

                    values("Verzinsliche Kosten")(0) += foko.Summe.SummeVerzinslicheKostenAnfangswert
                    values("Verzinsliche Kosten")(1) += foko.Summe.SummeVerzinslicheKostenGezahlt
                    values("Verzinsliche Kosten")(2) += foko.Summe.SummeVerzinslicheKosten
                Else
                    ' A failed Recalc is only logged. The account is still exported, and errorText
                    ' keeps the last message.
                    _logger.Error(errorText)
                End If

                DoProgress(i, fokos.Count(), "Berechne Forderungskonten...")
            Next

            ' The stopwatch still runs here, so the duration covers loading, recalculation and
            ' saving.
            Dim retval As Boolean = saldenExporter.SaveSalden(fokos, errorText)

            timer.Stop()

            ' The quota is computed only after a successful save and only for the protocol.
            If retval Then
                res.Result = FunctionResultType.AllRead
                res.FokoCount = fokos.Count()
                For Each val As KeyValuePair(Of String, Double()) In values
                    ' The quota is stored as a percentage. For example, an initial 1000 with 300
                    ' paid gives 100 * 300 / 1000 = 30.
                    val.Value(3) = 100 * val.Value(1) / val.Value(0)
                Next

                ' The protocol gets the elapsed time, the four values of each claim type and the
                ' number of exported accounts.
                protokoll = CreateSaldenProtokoll(filter, timer.Elapsed, values, fokos.Count)
            Else
                ' Nothing is assigned to protokoll on this path, so the caller's value remains.
                res.Result = FunctionResultType.Abbruch
            End If

            _logger.Debug($"PerformSaldenexport()..{res}")

            Return res
        End Function

        ''' <summary>
        ''' Builds the export protocol in three parts: a block with the count and the time of the
        ''' run, a table with the four values of each claim type, and a summary with the processing
        ''' time.
        ''' </summary>
        Private Function CreateSaldenProtokoll(filter As FokoFilter, duration As TimeSpan, values As IDictionary(Of String, Double()), count As Integer) As ZvUi.Protokoll
            ' The title date is the end date of the booking filter, or today when it has none,
            ' formatted as a short date.
            Dim bisDatum = If(filter.Buchungsfilter.Bis, Date.Today)
            Dim proto As New ZvUi.Protokoll() With {
                .Titel = $"Protokoll ZV Saldenexport, {bisDatum:d}"
            }

            ' Blocks are shown in the order they are added.
            proto.Blöcke = New List(Of ZvUi.Protokollblock)

            'Anzahl und Datum
            Dim uirows As List(Of ZvUi.UiRow) = New List(Of ZvUi.UiRow)
            ' Fixed widths keep the label and value columns aligned between the blocks.
            uirows.Add(New ZvUi.UiRow(ZvUi.RowType.NormalRow,
                                    New ZvUi.UiColumn("Anzahl:", HorizontalAlignment.Left) With {.AutoWidth = False, .Width = 20},
                                    New ZvUi.UiColumn(count.ToString(), HorizontalAlignment.Left) With {.AutoWidth = False, .Width = 80}))
            uirows.Add(New ZvUi.UiRow(ZvUi.RowType.NormalRow, New ZvUi.UiColumn("Datum:"), New ZvUi.UiColumn(Date.Now.ToString())))

            proto.Blöcke.Add(New ZvUi.Protokollblock With {
                                .Intro = New ZvUi.UiColumn("Für folgende Forderungskonten wurden die Salden exportiert."),
                                .Table = uirows})

            'Werte
            Dim headers As String() = {"Forderungsart", "Anfängliche Beträge (€)", "Gezahlte Beträge (€)", "Offene Beträge (€)", "Zahlungsquote (%)"}
            ' The five headers match the key column followed by the four slots of each value
            ' array.
            Dim columns = New List(Of ZvUi.UiColumn)()
            For Each header As String In headers
                columns.Add(New ZvUi.UiColumn(header, HorizontalAlignment.Center) With {.AutoWidth = False, .Width = 20})
            Next
            uirows = New List(Of ZvUi.UiRow)() From {
                New ZvUi.UiRow(ZvUi.RowType.HeaderRow, columns.ToArray)
                }

            ' The rows follow the order of the dictionary entries, each with its name and four
            ' numbers formatted with two decimals.
            For Each value In values
                Dim wertecolumns = New List(Of ZvUi.UiColumn)() From {
                    New ZvUi.UiColumn(value.Key, HorizontalAlignment.Left)
                }

                ' Every one of the four slots becomes a column, the quota included, so each data
                ' row has five cells like the header.
                For Each val As Double In value.Value
                    Dim str As String = String.Format("{0:0.00}", val)
                    wertecolumns.Add(New ZvUi.UiColumn(str, HorizontalAlignment.Right))
                Next

                uirows.Add(New ZvUi.UiRow(ZvUi.RowType.NormalRow, wertecolumns.ToArray))
            Next
            proto.Blöcke.Add(New ZvUi.Protokollblock With {
                                .Table = uirows})

            'Zeitaufwand
            uirows = New List(Of ZvUi.UiRow)
            ' Only hours, minutes and seconds are shown; days are not part of the text.
            uirows.Add(New ZvUi.UiRow(ZvUi.RowType.NormalRow,
                                    New ZvUi.UiColumn("Zeitaufwand der Verarbeitung:", HorizontalAlignment.Left) With {.AutoWidth = False, .Width = 20},
                                    New ZvUi.UiColumn(String.Format("{0:00}:{1:00}:{2:00}", duration.Hours, duration.Minutes, duration.Seconds), HorizontalAlignment.Left) With {.AutoWidth = False, .Width = 80}))

            ' The processing time goes into the summary, not into a block.
            proto.Zusammenfassung = uirows
            Return proto
        End Function


        ''' <summary>
        ''' Formats an amount with thousands grouping and two decimals, followed by a non-breaking
        ''' space and the euro sign from the user settings.
        ''' </summary>
        Private Function AsEuro(value As Double) As String
            Return $"{value.ToString("#,###,##0.00")}{ChrW(160)}{EuroSymbol}"
        End Function

        ''' <summary>
        ''' Declared WithEvents, but its events are forwarded only while the bulk methods attach
        ''' DoProgress and DoOnErrorOccurred with AddHandler. Outside those calls the events of the
        ''' IO manager are not passed on.
        ''' </summary>
        Private WithEvents _ioManager As IFokoManagerIO


#Region "Methods"
        ''' <summary>
        ''' Builds the base entry for the change protocol with the current user's number, the
        ''' account, the current time and a fixed program name.
        ''' </summary>
        Private Function GetProtokollItem(zvAktennummer As selvolio.zv.Akten.ZvAktennummer, vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion) As selvolio.zv.Protokoll.ProtokollItem
            Dim item As New selvolio.zv.Protokoll.ProtokollItem() With {
                .Benutzer = _raMain.RABenutzer.lNummer,
                .Foko = zvAktennummer,
                .Datum = Date.Now,
                .Programm = "zv.exe",
                .Vorgang = vorgang
            }
            Return item
        End Function

        'Protokoll schreiben
        Private Function GetProtokollBuchungsart(buchung As ClsFokoBuchung) As selvolio.zv.Protokoll.ProtokollTypes.Buchungsart
            ' Translates an account booking type into the protocol's booking type. Types without a
            ' case keep Unbekannt. Some translations differ from their names: ZahlungAllgemein is
            ' logged as ZahlungNachBgb, Gebühr as Rechtsanwaltskosten, VorgerichtlicheKosten as
            ' MbKosten, and both Zinssatzänderung variants for Hf as ZinsänderungHf.
            Dim buchungsart As selvolio.zv.Protokoll.ProtokollTypes.Buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Unbekannt
            Select Case buchung.Buchungsart
                Case ZvTypes.BuchungsartEnum.Auslagen
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Barauslagen
                Case ZvTypes.BuchungsartEnum.DynamischeZinsforderung
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.DynamischeZinsforderung
                Case ZvTypes.BuchungsartEnum.Erlass
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Erlass
                Case ZvTypes.BuchungsartEnum.FestgesetzteKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.FestgesetzteKosten
                Case ZvTypes.BuchungsartEnum.Gebühr
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Rechtsanwaltskosten
                Case ZvTypes.BuchungsartEnum.Hauptforderung
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Hauptforderung
                Case ZvTypes.BuchungsartEnum.MerkpostenAuslagen
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MerkpostenAuslagen
                Case ZvTypes.BuchungsartEnum.MerkpostenEvGebühr
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MerkpostenEvGebühr
                Case ZvTypes.BuchungsartEnum.MerkpostenGebühr
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MerkpostenGebühr
                Case ZvTypes.BuchungsartEnum.MerkpostenSonstigeKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MerkpostenSonstigeKosten
                Case ZvTypes.BuchungsartEnum.MerkpostenVerzinslicheGebühr
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MerkpostenVerzinslicheGebühr
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungEinzelneMonatlicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungHalbjährlicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungJährlicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungJährlicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungTäglicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungTäglicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungVierteljährlicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungErhöhungWöchentlicheHf
                Case ZvTypes.BuchungsartEnum.ReduzierungGetilgteKostenzinsen
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungGetilgteKostenzinsen
                Case ZvTypes.BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ReduzierungMonatlicheHfOhneNummer
                Case ZvTypes.BuchungsartEnum.RückstandKostenzinsen
                    ' RückstandKostenzinsen is explicitly logged as Unbekannt.
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Unbekannt
                Case ZvTypes.BuchungsartEnum.SonstigeKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.SonstigeKosten
                Case ZvTypes.BuchungsartEnum.Textzeile
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Textzeile
                Case ZvTypes.BuchungsartEnum.VerzinslicheGebühr
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.VerzinslicheGebühr
                Case ZvTypes.BuchungsartEnum.VorgerichtlicheKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.MbKosten
                Case ZvTypes.BuchungsartEnum.WeitereZinsforderung
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Zinsforderung
                Case ZvTypes.BuchungsartEnum.ZahlungAllgemein
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungNachBgb
                Case ZvTypes.BuchungsartEnum.ZahlungAufHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufHf
                Case ZvTypes.BuchungsartEnum.ZahlungAufHfZinsen
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufHfZinsen
                Case ZvTypes.BuchungsartEnum.ZahlungAufHfZinsenUndHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufHfZinsenUndHf
                Case ZvTypes.BuchungsartEnum.ZahlungAufKostenzinsen
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufKostenzinsen
                Case ZvTypes.BuchungsartEnum.ZahlungAufUnverzinslicheKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufUnverzinslicheKosten
                Case ZvTypes.BuchungsartEnum.ZahlungAufVerzinslicheKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungAufVerzinslicheKosten
                Case ZvTypes.BuchungsartEnum.ZahlungNachBgb
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZahlungNachBgb
                Case ZvTypes.BuchungsartEnum.ZinsartänderungAlleHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsartänderungAlleHf
                Case ZvTypes.BuchungsartEnum.ZinsartänderungBasiskosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsartänderungBasiskosten
                Case ZvTypes.BuchungsartEnum.ZinsartänderungEinzelneHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsartänderungEinzelneHf
                Case ZvTypes.BuchungsartEnum.Zinsberechnung
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.Zinsberechnung
                Case ZvTypes.BuchungsartEnum.ZinssatzänderungAlleHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsänderungHf
                Case ZvTypes.BuchungsartEnum.ZinssatzänderungEinzelneHf
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsänderungHf
                Case ZvTypes.BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinssatzänderungVerzinslicheKosten
                Case ZvTypes.BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZinsänderungUnverzinslicherFestgesetzterKosten
                Case ZvTypes.BuchungsartEnum.ZustellungMb
                    buchungsart = selvolio.zv.Protokoll.ProtokollTypes.Buchungsart.ZustellungMb
            End Select
            ' The protocol entry uses this type for the first booking of the list passed to
            ' WriteProtokoll.
            Return buchungsart
        End Function

        ''' <summary>
        ''' Appends the details from GetProtokolldetails to the entry's existing detail list.
        ''' </summary>
        Private Sub AddProtokollDetails(protItem As selvolio.zv.Protokoll.ProtokollItem,
                    vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion,
                    buchungen As IList(Of ClsFokoBuchung))
            For Each detail In GetProtokolldetails(vorgang, buchungen)
                protItem.Details.Add(detail)
            Next
        End Sub

        ''' <summary>
        ''' Builds the protocol details for a booking change. A deletion lists the fields of
        ''' buchungen(0); a change compares buchungen(0) as the old and buchungen(1) as the new
        ''' state and lists only the fields that differ. Any other action, or a change with fewer
        ''' than two bookings, gives an empty list.
        ''' </summary>
        Private Function GetProtokolldetails(vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion, buchungen As IList(Of ClsFokoBuchung)) As IList(Of selvolio.zv.Protokoll.ProtokollDetail)
            Dim details As New List(Of selvolio.zv.Protokoll.ProtokollDetail)
            If vorgang = selvolio.zv.Protokoll.ProtokollTypes.Aktion.ZeileGelöscht Then
                ' The caller passes the deleted booking as the first element.
                Dim buchung = buchungen(0)
                details.Add(selvolio.zv.Protokoll.ProtokollDetail.Datum(buchung.Buchungsdatum))
                details.Add(selvolio.zv.Protokoll.ProtokollDetail.Betrag(buchung.Betrag))
                details.Add(selvolio.zv.Protokoll.ProtokollDetail.Buchungstext(buchung.Buchungstext))
                ' Debtor assignment is logged only for cost bookings.
                If buchung.IsKostenbuchung Then
                    details.Add(selvolio.zv.Protokoll.ProtokollDetail.Schuldnerzuordnung(buchung.SchuldnerZuordnung))
                End If
                ' Interest details are logged only when a rate or an interest type is present.
                ' Within them, the maximum is logged only below 100 and the minimum only above 0.
                If buchung.Zinssatz <> 0 OrElse Not String.IsNullOrEmpty(buchung.Zinsart) Then
                    details.Add(selvolio.zv.Protokoll.ProtokollDetail.Zinsart(buchung.Zinsart))
                    details.Add(selvolio.zv.Protokoll.ProtokollDetail.Zinssatz(buchung.Zinssatz))
                    If buchung.Maximalzins < 100 Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Maximalzinssatz(buchung.Maximalzins))
                    End If
                    If buchung.Mindestzins > 0 Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Mindestzinssatz(buchung.Mindestzins))
                    End If
                End If
                ' The disputed flag is logged only for Hauptforderung bookings.
                If buchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung Then
                    details.Add(selvolio.zv.Protokoll.ProtokollDetail.IsBestritten(buchung.IsBestritten))
                End If

            ElseIf vorgang = selvolio.zv.Protokoll.ProtokollTypes.Aktion.ZeileGeändert Then
                ' With a single booking there is nothing to compare, so no details are added.
                If buchungen.Count > 1 Then
                    Dim alt = buchungen(0)
                    Dim neu = buchungen(1)
                    If alt.Buchungsdatum <> neu.Buchungsdatum Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Datum(alt.Buchungsdatum, neu.Buchungsdatum))
                    End If
                    If alt.Betrag <> neu.Betrag Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Betrag(alt.Betrag, neu.Betrag))
                    End If
                    If Not String.Equals(alt.Buchungstext, neu.Buchungstext, StringComparison.Ordinal) Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Buchungstext(alt.Buchungstext, neu.Buchungstext))
                    End If
                    ' Both the cost check and the disputed-flag check look at the old booking's
                    ' type.
                    If alt.IsKostenbuchung AndAlso alt.SchuldnerZuordnung <> neu.SchuldnerZuordnung Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Schuldnerzuordnung(alt.SchuldnerZuordnung, neu.SchuldnerZuordnung))
                    End If
                    If Not String.Equals(alt.Zinsart, neu.Zinsart, StringComparison.Ordinal) Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Zinsart(alt.Zinsart, neu.Zinsart))
                    End If
                    If alt.Zinssatz <> neu.Zinssatz Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Zinssatz(alt.Zinssatz, neu.Zinssatz))
                    End If
                    If alt.Maximalzins <> neu.Maximalzins Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Maximalzinssatz(alt.Maximalzins, neu.Maximalzins))
                    End If
                    If alt.Mindestzins <> neu.Mindestzins Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.Mindestzinssatz(alt.Mindestzins, neu.Mindestzins))
                    End If
                    ' The disputed flag is compared only when the old booking was a
                    ' Hauptforderung.
                    If alt.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung AndAlso alt.IsBestritten <> neu.IsBestritten Then
                        details.Add(selvolio.zv.Protokoll.ProtokollDetail.IsBestritten(alt.IsBestritten, neu.IsBestritten))
                    End If
                End If

            End If
            ' The list is returned even when empty, so callers can enumerate it without a null
            ' check.
            Return details
        End Function
#End Region 'Methods

#Region "Properties"
        ''' <summary>
        ''' The protocol manager is fetched from the factory on first use and then kept for this
        ''' instance.
        ''' </summary>
        Private ReadOnly Property ProtokollManager As selvolio.zv.Protokoll.IProtokollManager
            Get
                If _protocollManager Is Nothing Then
                    _protocollManager = LibFactory.GetProtokollManager
                End If
                Return _protocollManager
            End Get
        End Property

        ''' <summary>
        ''' The settings are loaded on first access through the Lazy fields and then shared by every
        ''' later call on this instance.
        ''' </summary>
        Private ReadOnly Property ZvSettings As ZvSettings
            Get
                Return _zvSettings.Value
            End Get
        End Property

        Private ReadOnly Property MahnverfahrenSettings As MahnverfahrenSettings
            Get
                Return _mahnverfahrenSettings.Value
            End Get
        End Property

#End Region 'Properties

        ''' <summary>
        ''' The constructor used to create working instances. It first runs the protected
        ''' constructor for configuration and logger, then sets the IO manager that all storage
        ''' calls go to.
        ''' </summary>
        Friend Sub New(ioManager As IFokoManagerIO)
            Me.New()
            _ioManager = ioManager
        End Sub

#Region "FokoManagerIO-Implementation"

        ''' <summary>
        ''' Lazy loading defers reading the settings until an account is created or a setting is
        ''' queried.
        ''' </summary>
        Private ReadOnly _zvSettings As New Lazy(Of ZvSettings)(AddressOf Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings)
        Private ReadOnly _mahnverfahrenSettings As New Lazy(Of MahnverfahrenSettings)(AddressOf Selvolio.ZV.Settings.Factory.LibFactory.GetMahnverfahrenSettings)
        ''' <summary>
        ''' Describes the manager by the IO manager's own text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return _ioManager.ToString()
        End Function

        ''' <summary>
        ''' The limit comes from the IO manager and is returned unchanged.
        ''' </summary>
        ReadOnly Property MaxUnterkonten As UInteger Implements IFokoManagerIO.MaxUnterkonten
            Get
                Return _ioManager.MaxUnterkonten
            End Get
        End Property
        Public ReadOnly Property ZvDataPath As String Implements IFokoManagerIO.ZvDataPath
            Get
                Return _ioManager.ZvDataPath
            End Get
        End Property

        ''' <summary>
        ''' Deletion of the stored data is delegated completely to the IO manager; this method only
        ''' logs before and after.
        ''' </summary>
        Public Function ClearData(ByRef errorText As String) As Boolean Implements IFokoManagerIO.ClearData
            _logger.Info("FokoManager.ClearData..")
            Dim res = _ioManager.ClearData(errorText)
            _logger.Info("FokoManager.ClearData..done")
            Return res
        End Function

        ''' <summary>
        ''' The path comes from ZvUtils, not from the IO manager.
        ''' </summary>
        ReadOnly Property ZvProtocolPath As String Implements IFokoManager.ZvProtocolPath
            Get
                Return ZvUtils.GetZVProtocolPath
            End Get
        End Property

        ''' <summary>
        ''' Saves an account and stamps LetzteÄnderung first, so even a failed save leaves the new
        ''' time on the object. A number that is not stored yet counts as a new account: it must not
        ''' be sub-account "0" or "00", and the licence count is increased before saving. If the
        ''' save then fails or throws, the count is reduced again in Finally.
        ''' </summary>
        Public Function Save(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Save
            _logger.Info($"FokoManager.Save({If(foko?.ZvAktennummer?.ToString(), "<leer>")})..")
            If foko Is Nothing Then Throw New ArgumentNullException(NameOf(foko))
            ' A missing number is rejected with an exception before anything is changed.
            If foko.ZvAktennummer Is Nothing Then Throw New ArgumentException("ZvAktennummer")

            Dim blnRet = False
            ' Änderungsdatum setzen
            foko.LetzteÄnderung = Date.Now
            ' Records whether the licence count was increased here, so Finally only undoes an
            ' increase that actually happened.
            Dim newFoko As Boolean = False
            ' The existence check decides between updating an existing account and creating a new
            ' one.
            If Not Exists(foko.ZvAktennummer) Then
                'nicht speichern, wenn es ein Unterkonto mit der nummer 00 oder 0 ist
                If foko.ZvAktennummer.Unterkonto.Equals("0") Or foko.ZvAktennummer.Unterkonto.Equals("00") Then
                    ' Only new accounts are refused for these sub-account numbers; an existing
                    ' account with such a number can still be saved.
                    errorText = $"Unterkonten mit ""{foko.ZvAktennummer.Unterkonto}"" können nicht neu erstellt werden"
                    Return False
                End If
                ' The licence count is increased before writing, so an account over the limit is
                ' never stored. When the increase fails, its message is returned in errorText.
                If Not LicenceManager.Instance.IncAnzahlForderungskonten(errorText) Then
                    _logger.Warn(errorText)
                    Return False
                End If
                newFoko = True
            End If

            ' Finally also runs when the IO manager throws. blnRet is still False then, so the
            ' count is reduced before the exception passes on.
            Try
                blnRet = _ioManager.Save(foko, errorText)
            Finally
                ' A failure to reduce the count is appended to the save error text, so both
                ' messages reach the caller.
                If Not blnRet Then
                    If newFoko Then
                        Dim tmptext As String = ""
                        If Not LicenceManager.Instance.DecAnzahlForderungskonten(tmptext) Then
                            errorText = errorText & " " & tmptext
                        End If
                    End If
                End If
            End Try

            _logger.Info("FokoManager.Save..done")
            Return blnRet
        End Function

        ''' <summary>
        ''' Both overloads forward to the IO manager unchanged, without logging or event forwarding.
        ''' </summary>
        Public Function LoadFokosFromList(aktenliste As IList(Of galvolin.stm.adrAkte), mitUnterkonten As Boolean, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadFokosFromList
            Return _ioManager.LoadFokosFromList(aktenliste, mitUnterkonten, aktenleseart)
        End Function
        Public Function LoadFokosFromList(aktenliste As IList(Of ZvAktennummer), mitUnterkonten As Boolean, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadFokosFromList
            Return _ioManager.LoadFokosFromList(aktenliste, mitUnterkonten, aktenleseart)
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("", True)>
        Public Function LoadOrCreate(zvAktennummerString As String, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManager.LoadOrCreate
            Return LoadOrCreate(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), foko, aktenleseart, errorText)
        End Function
        ''' <summary>
        ''' Loads the account if it exists; otherwise returns a new account object that is not
        ''' stored, and reports success. Callers must call Save to keep a newly created account.
        ''' foko is reset first, so a failed load leaves whatever the IO manager assigned.
        ''' </summary>
        Public Function LoadOrCreate(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManager.LoadOrCreate
            _logger.Debug($"FokoManager.LoadOrCreate({zvAktennummer})..")

            foko = Nothing
            ' The IO manager is asked directly here, so this check is not logged like Exists.
            If _ioManager.Exists(zvAktennummer) Then
                Return _ioManager.Load(zvAktennummer, foko, aktenleseart, errorText)

            Else
                ' The new account is built from the number alone; no Akte is read, unlike
                ' CreateFoko.
                foko = New Forderungskonto(zvAktennummer, True, ZvSettings, MahnverfahrenSettings)
                Return True
            End If


        End Function
        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error. It always reads
        ''' everything.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Load(zvAktennummerString As String, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManager.Load
            _logger.Info($"FokoManager.Load({If(zvAktennummerString, "<leer>")})..")
            Dim res = _ioManager.Load(zvAktennummerString, foko, galvolin.stm.clsAktenroutinen.raEnumlleseart.lng_LeseAlles, errorText)
            _logger.Info("FokoManager.Load..done")
            Return res
        End Function

        'weitere überladung für HAUPTDATEN maske
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Load(zvAktennummerString As String, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            ' The string goes to the IO manager unchanged, without conversion to a ZvAktennummer.
            _logger.Info($"FokoManager.Load({If(zvAktennummerString, "<leer>")})..")
            Dim res = _ioManager.Load(zvAktennummerString, foko, aktenleseart, errorText)
            _logger.Info("FokoManager.Load..done")
            Return res
        End Function

        ''' <summary>
        ''' Private, so it is reachable only through the IFokoManagerIO interface.
        ''' </summary>
        Private Function Load(zvAktennummer As ZvAktennummer, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            _logger.Info($"FokoManager.Load({zvAktennummer})..")
            Dim res = _ioManager.Load(zvAktennummer, foko, aktenleseart, errorText)
            _logger.Info("FokoManager.Load..done")
            Return res
        End Function

        ''' <summary>
        ''' Also reachable only through the interface. It passes the Aktennummer unchanged to the IO
        ''' manager.
        ''' </summary>
        Private Function Load(aktennummer As Aktennummer, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            _logger.Info($"FokoManager.Load({aktennummer})..")
            Dim res = _ioManager.Load(aktennummer, foko, aktenleseart, errorText)
            _logger.Info("FokoManager.Load..done")
            Return res
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("Da potentiell über LoadBulk mit Filter auch erreichbar, ist es unnötig, diese Methode in das Grundinterface des Repositories zu implementieren. Wird eh nicht genutzt", True)>
        Public Function LoadBulk(vonFoko As String, bisFoko As String, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            _logger.Info($"FokoManager.LoadBulk({If(vonFoko, "<leer>")}, {If(bisFoko, "<leer>")})..")

            Dim res As IList(Of Forderungskonto) = Nothing
            ' Progress and error events are forwarded only during the load. Both handlers are
            ' removed in Finally, so repeated calls do not stack handlers.
            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            AddHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            Try
                res = _ioManager.LoadBulk(vonFoko, bisFoko, errorText)

            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
                RemoveHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            End Try

            _logger.Info("FokoManager.LoadBulk..done")
            Return res
        End Function

        ''' <summary>
        ''' The cancellable bulk load used by PerformSaldenexport. It copies this instance's read
        ''' mode to the IO manager before loading and forwards progress and error events during the
        ''' load.
        ''' </summary>
        Public Function LoadBulk2(cancelToken As Threading.CancellationToken35, filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            _logger.Info($"FokoManager.LoadBulk({If(filter?.ToString, "<leer>")})..")

            Dim res As IList(Of Forderungskonto) = Nothing
            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            AddHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            Try
                ' The property getter already reads the IO manager's value, so this assignment
                ' writes the same value back.
                _ioManager.AktenLeseart = AktenLeseart
                res = _ioManager.LoadBulk(cancelToken, filter, errorText)

            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
                RemoveHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            End Try

            _logger.Info("FokoManager.LoadBulk..done")
            Return res
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Delete(zvAktennummerString As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            Return Delete(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), errorText)
        End Function

        ''' <summary>
        ''' Deletes the stored account. Only when deletion succeeds is the licence count reduced and
        ''' a KontoGelöscht entry written to the change protocol. A failed reduction of the count is
        ''' appended to errorText, and the method still returns True.
        ''' </summary>
        Public Function Delete(zvAktennummer As ZvAktennummer, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            _logger.Info($"FokoManager.Delete({zvAktennummer})..")
            ' On failure the counter and the protocol are left untouched.
            Dim ret As Boolean = _ioManager.Delete(zvAktennummer, errorText)
            If ret Then
                Dim tmptext = String.Empty
                If Not LicenceManager.Instance.DecAnzahlForderungskonten(tmptext) Then
                    errorText = errorText & " " & tmptext
                End If
                ' WriteProtokoll returns at once without writing when protocolling is off in the
                ' settings.
                Me.WriteProtokoll(zvAktennummer, selvolio.zv.Protokoll.ProtokollTypes.Aktion.KontoGelöscht, errorText)
            End If
            _logger.Info("FokoManager.Delete..done")
            Return ret
        End Function

        Public Function Delete(aktennummer As Aktennummer, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Delete
            Return Delete(New ZvAktennummer(aktennummer), errorText)
        End Function

        ''' <summary>
        ''' The setting switches every change-protocol entry of this class on or off.
        ''' </summary>
        Private Function FokoProtokollieren() As Boolean

            Return ZvSettings.Values.FokoProtokollieren
        End Function


        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("", True)>
        Public Function WriteProtokoll(zvAktennummerString As String, vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion, ByRef errorText As String) As Boolean Implements IFokoManager.WriteProtokoll
            Return WriteProtokoll(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), vorgang, errorText)
        End Function

        ''' <summary>
        ''' Writes a protocol entry without booking details. When protocolling is off, it returns
        ''' True without writing, so callers treat that as success.
        ''' </summary>
        Public Function WriteProtokoll(zvAktennummer As ZvAktennummer, vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion, ByRef errorText As String) As Boolean Implements IFokoManager.WriteProtokoll
            If Not FokoProtokollieren() Then Return True

            Dim protItem = GetProtokollItem(zvAktennummer, vorgang)

            Return ProtokollManager.WriteProtokoll(protItem, errorText)
        End Function

        <Obsolete("", True)>
        Public Function WriteProtokoll(zvAktennummerString As String, vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion, buchungen As IList(Of ClsFokoBuchung), ByRef errorText As String) As Boolean Implements IFokoManager.WriteProtokoll
            Return WriteProtokoll(ZvAktennummer.GetFromFileControlFormat(zvAktennummerString), vorgang, buchungen, errorText)
        End Function
        ''' <summary>
        ''' Writes a protocol entry with booking details. The booking type is taken from the first
        ''' booking, and the details depend on the action: one booking for a deleted line, old and
        ''' new booking for a changed line.
        ''' </summary>
        Public Function WriteProtokoll(zvAktennummer As ZvAktennummer, vorgang As selvolio.zv.Protokoll.ProtokollTypes.Aktion, buchungen As IList(Of ClsFokoBuchung), ByRef errorText As String) As Boolean Implements IFokoManager.WriteProtokoll
            If Not FokoProtokollieren() Then Return True

            Dim protItem = GetProtokollItem(zvAktennummer, vorgang)
            ' Without bookings the entry is written with only the base data.
            If buchungen IsNot Nothing AndAlso buchungen.Count > 0 Then
                protItem.Buchungsart = GetProtokollBuchungsart(buchungen(0))
                AddProtokollDetails(protItem, vorgang, buchungen)
            End If
            Return ProtokollManager.WriteProtokoll(protItem, errorText)
        End Function
        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Exists(zvAktennummerString As String) As Boolean Implements IFokoManagerIO.Exists
            _logger.Info($"FokoManager.Exists({If(zvAktennummerString, "<leer>")})..")
            Dim blnRet = _ioManager.Exists(zvAktennummerString)
            _logger.Info($"FokoManager.Exists({If(zvAktennummerString, "<leer>")})..{blnRet}")
            Return blnRet
        End Function

        ''' <summary>
        ''' Logs the question and the answer around the IO manager's check. Save, CreateFoko and the
        ''' copy methods use this overload, so each such call produces two log lines.
        ''' </summary>
        Function Exists(zvAktennummer As ZvAktennummer) As Boolean Implements IFokoManagerIO.Exists
            _logger.Info($"FokoManager.Exists({If(zvAktennummer?.ToString(), "<leer>")})..")
            Dim blnRet = _ioManager.Exists(zvAktennummer)
            _logger.Info($"FokoManager.Exists({If(zvAktennummer?.ToString(), "<leer>")})..{blnRet}")
            Return blnRet
        End Function

        ''' <summary>
        ''' Same check for a plain Aktennummer, passed unchanged to the IO manager.
        ''' </summary>
        Function Exists(aktennummer As Aktennummer) As Boolean Implements IFokoManagerIO.Exists
            _logger.Info($"FokoManager.Exists({aktennummer})..")
            Dim blnRet = _ioManager.Exists(aktennummer)
            _logger.Info($"FokoManager.Exists({aktennummer})..{blnRet}")
            Return blnRet
        End Function

        ''' <summary>
        ''' Kept only for the interface. Any compiled call to it is a build error.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function GetUnterkonten(aktennummer As String) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            _logger.Info($"FokoManager.GetUnterkonten({If(aktennummer, "<leer>")})..")
            Dim res = _ioManager.GetUnterkonten(aktennummer)
            _logger.Info($"FokoManager.GetUnterkonten({If(aktennummer, "<leer>")})..{If(res Is Nothing, 0, res.Count())}")
            Return res
        End Function

        ''' <summary>
        ''' The log line shows how many sub-accounts were found; a Nothing result is logged as 0 and
        ''' returned unchanged.
        ''' </summary>
        Public Function GetUnterkonten(zvAktennummer As ZvAktennummer) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            _logger.Info($"FokoManager.GetUnterkonten({zvAktennummer})..")
            Dim res = _ioManager.GetUnterkonten(zvAktennummer)
            _logger.Info($"FokoManager.GetUnterkonten({zvAktennummer})..{If(res Is Nothing, 0, res.Count)}")
            Return res
        End Function

        ''' <summary>
        ''' Same as the ZvAktennummer overload, with the Aktennummer passed unchanged.
        ''' </summary>
        Public Function GetUnterkonten(aktennummer As Aktennummer) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            _logger.Info($"FokoManager.GetUnterkonten({aktennummer})..")
            Dim res = _ioManager.GetUnterkonten(aktennummer)
            _logger.Info($"FokoManager.GetUnterkonten({aktennummer})..{If(res Is Nothing, 0, res.Count)}")
            Return res
        End Function
        ''' <summary>
        ''' Loads all accounts with the IO manager's own cancellation token type, forwarding
        ''' progress and error events during the load.
        ''' </summary>
        Public Function LoadAll(cancellationToken As Threading.CancellationToken) As IFokoCollectionIOResult Implements IFokoManagerIO.LoadAll
            _logger.Info($"FokoManager.LoadAll()..")

            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            AddHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            Try
                ' Returning inside Try still runs Finally, so both handlers are removed and the
                ' done line is logged, even when the load throws.
                Return _ioManager.LoadAll(cancellationToken)

            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
                RemoveHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
                _logger.Info($"FokoManager.LoadAll()..done")
            End Try
        End Function
        ''' <summary>
        ''' Verwende Überladung mit CancellationToken, da bei langandauernde Prozessen die Löschung über den Token erfolgen sollte
        ''' </summary>
        <Obsolete("Use Version with CancellationToken")>
        Public Function LoadBulk(filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            ' Not cancellable, unlike LoadBulk2. Events are forwarded in the same way.
            _logger.Info($"FokoManager.LoadBulk({If(filter?.ToString(), "<leer>")})..")

            Dim res As IList(Of Forderungskonto) = Nothing
            AddHandler _ioManager.OnProgress, AddressOf DoProgress
            AddHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            Try
                res = _ioManager.LoadBulk(filter, errorText)

            Finally
                RemoveHandler _ioManager.OnProgress, AddressOf DoProgress
                RemoveHandler _ioManager.ErrorOccurred, AddressOf DoOnErrorOccurred
            End Try

            _logger.Info("FokoManager.LoadBulk..done")
            Return res
        End Function


        ''' <summary>
        ''' Still delegated to the IO manager, which decides what a backup does.
        ''' </summary>
        <Obsolete("Backup wird nicht mehr unterstützt.")>
        Public Function Backup(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Backup
            _logger.Info($"FokoManager.Backup({foko.ZvAktennummer})..")
            Dim blnRet = _ioManager.Backup(foko, errorText)
            _logger.Info("FokoManager.Backup..done")
            Return blnRet
        End Function

        ''' <summary>
        ''' Restores an account from its backup with the same licence handling as Save: a number
        ''' that does not exist yet increases the count first, and a failed or throwing restore
        ''' reduces it again.
        ''' </summary>
        <Obsolete("Backup wird nicht mehr unterstützt.")>
        Public Function Restore(zvAktennummerString As String, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Restore
            _logger.Info($"FokoManager.Restore({zvAktennummerString})..")

            Dim blnRet As Boolean

            Dim newFoko As Boolean = False
            ' The existence check uses the obsolete string overload, so it is logged with the
            ' string form.
            If Not Exists(zvAktennummerString) Then
                If LicenceManager.Instance.IncAnzahlForderungskonten(errorText) = False Then
                    _logger.Warn(errorText)
                    Return False
                End If
                newFoko = True
            End If

            ' blnRet starts as False, so an exception inside Restore also leads to the count being
            ' reduced in Finally.
            Try
                blnRet = _ioManager.Restore(zvAktennummerString, errorText)
            Finally
                If Not blnRet Then
                    If newFoko Then
                        Dim tmptext As String = ""
                        If Not LicenceManager.Instance.DecAnzahlForderungskonten(tmptext) Then
                            errorText = errorText & " " & tmptext
                        End If
                    End If
                End If
            End Try

            _logger.Info("FokoManager.Restore..done")

            Return blnRet

        End Function

        ''' <summary>
        ''' Delegated unchanged to the IO manager.
        ''' </summary>
        <Obsolete("Backup wird nicht mehr unterstützt.")>
        Public Function ExistsBackup(zvAktennummerString As String) As Boolean Implements IFokoManagerIO.ExistsBackup
            Return _ioManager.ExistsBackup(zvAktennummerString)
        End Function

#Region "Events"

        ''' <summary>
        ''' Own events that callers subscribe to. The IO manager's events reach them only through
        ''' DoProgress and DoOnErrorOccurred.
        ''' </summary>
        Public Event OnProgress(pos As Integer, max As Integer, info As String) Implements IFokoManagerIO.OnProgress
        Public Event ErrorOccurred(sender As Object, eventArgs As Events.InfoEventArgs) Implements IFokoManagerIO.ErrorOccurred

        ''' <summary>
        ''' Used both as a handler for IO manager progress and directly by the list builders, so
        ''' callers see loading and calculating progress through one event.
        ''' </summary>
        Private Sub DoProgress(pos As Integer, max As Integer, info As String)
            RaiseEvent OnProgress(pos, max, info)
        End Sub
        ''' <summary>
        ''' Passes on the original sender, so subscribers see the IO manager as the source, not this
        ''' manager.
        ''' </summary>
        Private Sub DoOnErrorOccurred(sender As Object, eventArgs As Events.InfoEventArgs)
            RaiseEvent ErrorOccurred(sender, eventArgs)
        End Sub
#End Region 'Events
#End Region 'FokoManagerIO-Implementation

    End Class

End Namespace
