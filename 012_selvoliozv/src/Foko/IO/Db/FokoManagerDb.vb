' Persists Forderungskonto objects in a SQL database through Entity Framework, implementing
' IFokoManagerIO for one pool. The constructor builds the pool's connection string and runs
' InitDB, which stops unless the prerequisite conversion states and the database exist, then runs
' setup scripts and checks that every required table is present. Single reads go through
' ConstraintByFokonummer, bulk reads through a join with tblAkten, and AssignMethods copies each
' database row into a domain object while OnProgress reports the position. Save and delete each
' open their own context and transaction and call SaveChanges after nearly every step, and Save
' reconciles the stored Beteiligte and Buchungen rows with the in-memory lists by reusing,
' inserting or deleting rows.
Imports System.Data.Entity
Imports System.Data.Entity.Validation
Imports System.Linq.Expressions
Imports System.Text
Imports System.Threading
Imports log4net
Imports Selvolio.Data.Entity.Legacy
Imports Selvolio.Data.Entity.Legacy.Extensions
Imports Selvolio.Data.Entity.Legacy.ZvEFExtensions
Imports selvolio.zv.Akten
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions
Imports selvolio.zv.Exceptions
Imports selvolio.zv.Foko.IO
Imports selvolio.zv.Types

Namespace Foko.IO.Db
    Partial Friend Class FokoManagerDb
        Implements IFokoManagerIO


        ''' <summary>
        ''' Upper limit handed out through MaxUnterkonten; no other code in this class reads it.
        ''' </summary>
        Private Const _MaxUnterkonten As UInteger = 99UI
        ''' <summary>
        ''' Multiplier that folds a year and a running number into one sortable key (year * 100000 +
        ''' number); ordering by the key matches ordering by year and then number only while running
        ''' numbers stay below 100000.
        ''' </summary>
        Private Const LfdFaktor = 100000

        ' Implementiert laut Konvention aus VbFokoIO.vb das ErrorOccurred und das OnProgressEvent

        Public Event OnProgress(pos As Integer, max As Integer, info As String) Implements IFokoManagerIO.OnProgress
        Public Event ErrorOccurred As IFokoManagerIO.ErrorOccurredEventHandler Implements IFokoManagerIO.ErrorOccurred

        Private ReadOnly _config As Configuration = configuration.Instance
        Private ReadOnly _logger As ILog
        Private ReadOnly _selectedPool As String
        Private ReadOnly _entityFrameworkConnectionString As String

        ''' <summary>
        ''' Shared, stateless comparers used by UpdateBeteiligte and UpdateBuchungen to split the
        ''' stored rows into kept and freed ones.
        ''' </summary>
        Private Shared ReadOnly _cmpBeteiligter As New BeteiligterComparer()
        Private Shared ReadOnly _cmpBuchung As New BuchungComparer()


#Region "XXX Ausstehend"

        ''' <summary>
        ''' Backing field for AktenLeseart; the property below only stores and returns it, and Load
        ''' copies its own parameter onto the loaded object instead of reading this field.
        ''' </summary>
        Private _AktenLeseart As galvolin.stm.clsAktenroutinen.raEnumlleseart = CType(127, galvolin.stm.clsAktenroutinen.raEnumlleseart)

        Public Property AktenLeseart As galvolin.stm.clsAktenroutinen.raEnumlleseart Implements IFokoManagerIO.AktenLeseart
            Get
                Return _AktenLeseart
            End Get
            Set(ByVal Value As galvolin.stm.clsAktenroutinen.raEnumlleseart)
                _AktenLeseart = Value

            End Set
        End Property

        ''' <summary>
        ''' Delegates to ZvDraftUtils; DeleteByFileControlFormat also calls this after a committed
        ''' delete and appends any failure message to its errorText.
        ''' </summary>
        Public Function DeleteDrafts(zvakte As Akten.ZvAktennummer) As OperationResult Implements IFokoManagerIO.DeleteDrafts
            Return ZvDraftUtils.DeleteDrafts(zvakte)
        End Function

        Public ReadOnly Property MaxUnterkonten As UInteger Implements IFokoManagerIO.MaxUnterkonten
            Get
                Return _MaxUnterkonten
            End Get
        End Property

        ''' <summary>
        ''' The path is chosen by Utils for the DB storage kind; no pool is passed, so it does not
        ''' depend on _selectedPool.
        ''' </summary>
        ReadOnly Property ZvDataPath As String Implements IFokoManagerIO.ZvDataPath
            Get
                Return Utils.GetDataPath(ZvTypes.ZvDatenSpeicherOrtEnum.DB)
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Runs once, before any instance creates a SelvoLioContext.
        ''' </summary>
        Shared Sub New()
            Utils.EnsureStaticReference(Of System.Data.Entity.SqlServer.SqlProviderServices)()
        End Sub

        ''' <summary>
        ''' Uses the pool directory from Utils; like the other constructor it throws
        ''' InitIoManagerException when the database is not ready.
        ''' </summary>
        Friend Sub New()
            Me.New(Utils.GetPoolDir())
        End Sub

        ''' <summary>
        ''' Order matters: the logger must exist before InitDB, whose catch blocks log through it,
        ''' and the connection string built here is reused by every method that opens a
        ''' SelvoLioContext on this pool, except LoadBulk2, which builds its own. InitDB throws on
        ''' any setup problem, so a constructed instance has passed all table checks.
        ''' </summary>
        Friend Sub New(pool As String)
            _logger = LibFactory.GetLogger()
            _selectedPool = pool
            _entityFrameworkConnectionString = Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioConnectionString(_selectedPool, False)
            Me.InitDB()
        End Sub

        ''' <summary>
        ''' The text carries the database name derived from the pool, not the pool value itself.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return $"DbFokoManager@{Database.GetDataBaseName(_selectedPool)}"
        End Function

        Private Sub DoProgress(pos As Integer, max As Integer, info As String)
            RaiseEvent OnProgress(pos, max, info)
        End Sub

        ''' <summary>
        ''' Setup runs in a fixed order: prerequisites, initial setup, scripts, then a final check
        ''' that every required ZV and non-ZV table exists. Every failure leaves as
        ''' InitIoManagerException, but only the last two catch branches write to the log.
        ''' </summary>
        Private Sub InitDB()
            Try
                ThrowIfRequirementsAreMissing()
                Dim databaseName = Database.GetDataBaseName(_selectedPool)
                Database.PerformInitialSetup(databaseName)
                ' Inner handler: an InitIoManagerException from the scripts passes through
                ' unchanged, while any other error from this step, an SqlException included, is
                ' wrapped here with the table-creation message and so never reaches the
                ' SqlException branch below.
                Try
                    Database.CheckAndRunZvScripts(_selectedPool)
                Catch ex As selvolio.zv.Exceptions.InitIoManagerException
                    Throw
                Catch ex As Exception
                    Throw New InitIoManagerException("Das Anlegen der Tabellen hat einen Fehler verursacht.", ex)
                End Try
                'XXX Sicherheitshalber noch einmal prüfen, ob alle Tabellen vorhanden sind
                For Each pair In Database.RequiredZvTables.Concat(Database.RequiredNonZvTables)
                    ' All required tables are checked even after the scripts succeeded; the first
                    ' missing one stops initialisation with its description and name in the
                    ' message.
                    If Not Database.ExistsTable(databaseName, pair.Key) Then
                        Throw New InitIoManagerException($"Die {pair.Value}({pair.Key}) konnte nicht in der Datenbank gefunden werden.")
                    End If
                Next
            Catch ex As System.IO.FileNotFoundException
                ' A missing script file, and an SQL error from the prerequisite or setup steps,
                ' become InitIoManagerException without being logged here; only the file name of
                ' the missing script goes into the message.
                Throw New InitIoManagerException($"Das SQL-Skript {ex.FileName} konnte nicht gefunden werden.")
            Catch ex As SqlClient.SqlException
                Throw New InitIoManagerException("Fehler beim Ausführen eines SQL-Skripts.", ex)
            Catch ex As InitIoManagerException
                ' Exceptions already converted inside the Try, such as those from the prerequisite
                ' check or the table loop, are logged and rethrown unchanged.
                _logger.Error("Error initializing Database", ex)
                Throw
            Catch ex As Exception
                _logger.Error("Error initializing Database", ex)
                ' Any other error is logged and wrapped, so callers of the constructor only need
                ' to handle InitIoManagerException.
                Throw New InitIoManagerException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Both the Akten and the Adressen check must return True, and the pool's database must
        ''' already exist; this class does not create it, as CreateDatabase shows.
        ''' </summary>
        Private Sub ThrowIfRequirementsAreMissing()
            If Not AreAktenSQL() OrElse Not AreAdressenOnSQL() Then
                Throw New InitIoManagerException("Um die Zwangsvollstreckung auf SQL verwenden zu können, müssen sowohl Akten als auch Adressen auf SQL umgestellt sein.")
            End If
            Dim databaseName = Database.GetDataBaseName(_selectedPool)
            If Not Database.ExistsDatabase(databaseName) Then
                Throw New InitIoManagerException($"Die Datenbank {databaseName} konnte nicht gefunden werden.")
            End If
        End Sub

        Private Function AreAdressenOnSQL() As Boolean
            ' Asks the runtime whether a fixed conversion state has been reached; AreAktenSQL
            ' below does the same with a different state value.
            Return galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(CType(14, galvolin.common.contracts.Konvertierungsstand))
        End Function

        Private Function AreAktenSQL() As Boolean
            Return galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(CType(16, galvolin.common.contracts.Konvertierungsstand))
        End Function

#Region "Mögliche Grundlage für neue Funktionalität"

        ''' <summary>
        ''' If the pool database exists, all rows of the tables in Database.Tables are deleted;
        ''' otherwise CreateDatabase reports that creation is not possible. errorText starts empty
        ''' and receives the exception message if the existence check throws, and any such exception
        ''' yields False.
        ''' </summary>
        Public Function ClearData(ByRef errorText As String) As Boolean Implements IFokoManagerIO.ClearData
            _logger.Debug($"FokoManagerDb.ClearData()..")
            errorText = String.Empty
            Try
                If Database.ExistsDatabase(Database.GetDataBaseName(_selectedPool)) Then
                    Return ClearDatabase(errorText)
                Else
                    Return CreateDatabase(errorText)
                End If
            Catch ex As Exception
                errorText = ex.Message
                _logger.Error(ex.Message, ex)
            Finally
                _logger.Debug("FokoManagerDb.ClearData()..done")
            End Try
            Return False
        End Function

#End Region

        ''' <summary>
        ''' Always fails with a fixed message; a missing database cannot be created from here.
        ''' </summary>
        Private Function CreateDatabase(ByRef errorText As String) As Boolean
            errorText = "Datenbankerzeugung nicht über die Zwansvollstreckung möglich."
            Return False
        End Function

        ''' <summary>
        ''' Deletes the rows of every table listed in Database.Tables inside one transaction, in the
        ''' order that list yields them. If any DELETE fails, Commit is not reached, the transaction
        ''' is disposed without commit, the error is logged and False is returned with errorText
        ''' left as the caller set it.
        ''' </summary>
        Private Function ClearDatabase(ByRef errorText As String) As Boolean
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    Using entityTransaction = context.Database.BeginTransaction
                        For Each table In Database.Tables
                            context.Database.ExecuteSqlCommand($"DELETE FROM {table}")

                        Next
                        entityTransaction.Commit()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
            End Try
            Return False
        End Function


        ''' <summary>
        ''' Narrows a query to the account identified by fokonummer: the number's Jahrgang goes
        ''' through GetFullYear before comparison, a null Unterakte matches Unteraktennummer 0, and
        ''' a null Unterkonto matches a missing or empty Unterkonto. For example, a number with
        ''' Unteraktennummer 0 and no Unterkonto matches a row whose Unterakte and Unterkonto are
        ''' both null. The result stays an IQueryable, so the filter is translated into SQL together
        ''' with the Include calls already applied by the caller.
        ''' </summary>
        Private Function ConstraintByFokonummer(fokonummer As ZvAktennummer, fokos As IQueryable(Of ZvForderungskonten)) As IQueryable(Of ZvForderungskonten)
            'Dieser Filter hätte auch in die Abfrage des Zusammengebauten Repositories eingesetzt werden können, aber da der evtl. irgendwann 
            'optimiert wird, baue ich hier den Anteil in eine eigene Funktion aus
            Dim jahrgang = DateUtils.GetFullYear(fokonummer.Jahrgang)
            Return (From f In fokos
                    Where f.Jahrgang = jahrgang AndAlso f.LaufendeAktennummer = fokonummer.LaufendeNummer AndAlso
                          ((f.Unterakte Is Nothing AndAlso fokonummer.Unteraktennummer = 0) OrElse f.Unterakte = fokonummer.Unteraktennummer) AndAlso
                          ((f.Unterkonto Is Nothing AndAlso String.IsNullOrEmpty(fokonummer.Unterkonto)) OrElse f.Unterkonto.Equals(fokonummer.Unterkonto))
                    Select f)
        End Function

        ''' <summary>
        ''' Marked obsolete with the error flag, so code compiled against this overload fails to
        ''' build; it converts the string with GetFromFileControlFormat, loads through LoadInternal
        ''' and only then copies aktenleseart onto the loaded object.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function Load(zvAktennummer As String, ByRef foko As Forderungskonto, aktenleseart As galvolin.stm.clsAktenroutinen.raEnumlleseart, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Load
            _logger.Debug($"FokoManagerDb.Load({If(zvAktennummer, "<leer>")})..")
            Dim result As Boolean = True
            Dim fokonummer = Akten.ZvAktennummer.GetFromFileControlFormat(zvAktennummer)
            result = LoadInternal(fokonummer, foko, errorText)
            If foko IsNot Nothing Then
                foko.AktenLesart = aktenleseart
            End If
            _logger.Debug($"FokoManagerDb.Load({If(zvAktennummer, "<leer>")})..{result}")
            Return result
        End Function

        ''' <summary>
        ''' Loads one account with all booking detail tables and the Stammdaten with their
        ''' Beteiligte in a single query. No match returns False with a message; more than one match
        ''' makes SingleOrDefault throw, which ends in the catch and also returns False. On every
        ''' failure foko is set to Nothing, even when the caller passed an instance in.
        ''' </summary>
        Private Function LoadInternal(fokonummer As ZvAktennummer, ByRef foko As Forderungskonto, ByRef errorText As String) As Boolean
            errorText = String.Empty
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    Dim query As IQueryable(Of ZvForderungskonten) = context.ZvForderungskonten.
                        Include(Function(f) f.ZvBuchungen).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvGebuehrendetails)).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvHfDetails)).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvZahlungsdetails)).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvZinsdetails)).
                        Include(Function(f) f.ZvFokoStammdaten).
                        Include(Function(f) f.ZvFokoStammdaten.ZvFokoBeteiligte)
                    query = ConstraintByFokonummer(fokonummer, query)
                    Dim dbFoko = query.SingleOrDefault()
                    If dbFoko Is Nothing Then
                        errorText = $"Das Foko ""{fokonummer.AsAnzeige}"" konnte nicht gefunden werden."
                        _logger.Warn(errorText)
                        foko = Nothing
                        Return False
                    End If
                    ' A caller-supplied instance is reinitialised and refilled rather than
                    ' replaced, so references the caller holds to it stay valid.
                    If foko Is Nothing Then
                        foko = New Forderungskonto(fokonummer, False)
                    Else
                        foko.Init(fokonummer, False)
                    End If
                    AssignMethods.Assign(foko, dbFoko)
                    foko.Buchungen.LöseAufHfTextzeilen()
                    Return True
                End Using
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
                errorText = ex.Message
                foko = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Parses both bounds first; an unparsable bound throws AktennummerFormatException to the
        ''' caller instead of returning errorText. Only the range is set on the filter, and loading
        ''' runs without cancellation through LoadBulk2.
        ''' </summary>
        <Obsolete("Da potentiell über LoadBulk mit Filter auch erreichbar, ist es unnötig, diese Methode in das Grundinterface des Repositories zu implementieren. Wird eh nicht genutzt")>
        Public Function LoadBulk(vonFoko As String, bisFoko As String, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            _logger.Debug($"FokoManagerDb.LoadBulk({If(vonFoko, "<leer>")}, {If(bisFoko, "<leer>")})..")
            Dim filter As New FokoFilter(True)
            Dim akteVon As ZvAktennummer = Nothing
            If Not ZvAktennummer.TryParse(vonFoko, akteVon) Then
                Throw New Akten.AktennummerFormatException(vonFoko)
            End If
            Dim akteBis As ZvAktennummer = Nothing
            If Not ZvAktennummer.TryParse(bisFoko, akteBis) Then
                Throw New Akten.AktennummerFormatException(bisFoko)
            End If
            filter.AkteVon = akteVon
            filter.AkteBis = akteBis
            Dim result = LoadBulk2(New CancellationToken35(False), filter, errorText)
            _logger.Debug($"FokoManagerDb.LoadBulk({If(vonFoko, "<leer>")}, {If(bisFoko, "<leer>")})..{If(result IsNot Nothing, result.Count, 0)}")
            Return result
        End Function

        <Obsolete("Use LoadBulk2 With CancellationToken")>
        Public Function LoadBulk(filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            Return LoadBulk2(New CancellationToken35(False), filter, errorText)
        End Function

        ''' <summary>
        ''' Loads every account whose file lies in the filter's range and passes the filter. In the
        ''' database it joins each account with its tblAkten row, narrows by the sort-key range and
        ''' by every non-empty filter criterion, and orders by the four key columns; in memory each
        ''' row is converted and kept only if filter.Check accepts it. On cancellation the loop
        ''' stops and the accounts loaded so far are returned; on an exception errorText is set and
        ''' the partly filled list is returned, never Nothing.
        ''' </summary>
        Public Function LoadBulk2(cancelToken As CancellationToken35, filter As FokoFilter, ByRef errorText As String) As IList(Of Forderungskonto) Implements IFokoManagerIO.LoadBulk
            _logger.Debug($"FokoManagerDb.LoadBulk2({If(filter?.ToString(), "<leer>")})..")
            Dim result As New List(Of Forderungskonto)
            ' Example: if GetFullYear yields 2019 for the lower bound and its running number is
            ' 42, sortVon is 2019 * 100000 + 42 = 201900042.
            Dim sortVon As Long = GetSortIndex(filter.AkteVon.Jahrgang, filter.AkteVon.LaufendeNummer)
            Dim sortBis As Long = GetSortIndex(filter.AkteBis.Jahrgang, filter.AkteBis.LaufendeNummer)
            Try
                ' Opens the context with a connection string built from Nothing and True, not with
                ' the pool string built in the constructor.
                Using context As New SelvoLioContext(Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioConnectionString(Nothing, True))
                    ' The join matches year, running number and Unterakte, treating a null running
                    ' number and a null Unterakte as 0; Unterkonto takes no part, so every
                    ' Unterkonto account of a file joins the same tblAkten row.
                    Dim query = From f In context.ZvForderungskonten
                                From a In context.tblAkten
                                Where f.Jahrgang = a.iAktenjahrgang AndAlso f.LaufendeAktennummer = If(a.iLaufendeNummer, 0) AndAlso If(f.Unterakte, 0) = If(a.yIDUnterakte, 0)
                                Select Akte = a, Foko = f

                    ' Keeps files whose key iAktenjahrgang * LfdFaktor + running number lies
                    ' between sortVon and sortBis, both ends inclusive. Example: with sortVon
                    ' 201900042 and sortBis 201900050, file 2019/45 (key 201900045) is kept and
                    ' file 2019/51 is not.
                    query = From r In query
                            Where sortVon <= r.Akte.iAktenjahrgang * LfdFaktor + If(r.Akte.iLaufendeNummer, 0) AndAlso
                                  sortBis >= r.Akte.iAktenjahrgang * LfdFaktor + If(r.Akte.iLaufendeNummer, 0)

                    ' Each criterion below applies only when it is set, so an otherwise empty
                    ' filter restricts by range and the AbgelegteAkte choice alone. Filter enum
                    ' values are cast to Byte to compare with yAktenArt.
                    If filter.Aktenarten.Count > 0 Then
                        Dim aktenarten = filter.Aktenarten.Select(Function(art) CByte(art))
                        query = From r In query Where aktenarten.Contains(r.Akte.yAktenArt)
                    End If
                    If filter.Aktensachbearbeiter.Count > 0 Then
                        query = From r In query Where filter.Aktensachbearbeiter.Contains(r.Akte.sAktenSachbearbeiter)
                    End If
                    If filter.Referate.Count > 0 Then
                        query = From r In query Where filter.Referate.Contains(CInt(r.Akte.iReferat))
                    End If
                    If filter.Aktenkennzeichen.Count > 0 Then
                        query = From r In query Where filter.Aktenkennzeichen.Contains(r.Akte.sAktenKennzeichen)
                    End If
                    If filter.Akteninfos.Count > 0 Then
                        ' Keeps a file if any of its history entries has an iTätigkeit contained
                        ' in the filter list.
                        query = From r In query Where filter.Akteninfos.Intersect(r.Akte.tblAktenHistorie.Select(Function(h) CInt(h.iTätigkeit))).Any()
                    End If
                    If filter.Aktenbeteiligter.HasValue Then
                        ' Keeps a file if any of its participants has the requested address
                        ' number.
                        query = From r In query Where r.Akte.tblAktenBeteiligte.Any(Function(b) b.iAdressnummer = filter.Aktenbeteiligter.Value)
                    End If
                    If Not String.IsNullOrEmpty(filter.Name) Then
                        ' Name and SachstandKey are prefix matches, not equality tests.
                        query = From r In query Where r.Akte.sAktenKurzBezeichnung.StartsWith(filter.Name)
                    End If
                    If Not String.IsNullOrEmpty(filter.SachstandKey) Then
                        query = From r In query Where r.Akte.sAktenStand.StartsWith(filter.SachstandKey)
                    End If
                    ' Aktiv means no archive number and an archive date in or before 1900;
                    ' Ausschließlich is the exact opposite; any other AbgelegteAkte value keeps
                    ' archived and active files together.
                    If filter.AbgelegteAkte = FokoFilter.AbgelegteAkten.Aktiv Then
                        query = From r In query Where r.Akte.iAblageNummer = 0 AndAlso r.Akte.dtAblage.Year <= 1900
                    ElseIf filter.AbgelegteAkte = FokoFilter.AbgelegteAkten.Ausschließlich Then
                        query = From r In query Where r.Akte.iAblageNummer > 0 OrElse r.Akte.dtAblage.Year > 1900
                    End If

                    ' Only fee and HF details and the Beteiligte are included here; unlike
                    ' LoadInternal, payment and interest details are not part of this query.
                    Dim fokos As IQueryable(Of ZvForderungskonten) = (From r In query Select r.Foko).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvGebuehrendetails)).
                        Include(Function(f) f.ZvBuchungen.Select(Function(b) b.ZvHfDetails)).
                        Include(Function(f) f.ZvFokoStammdaten.ZvFokoBeteiligte)

                    ' Sorting by all four key columns also orders the Unterakte and Unterkonto
                    ' accounts within one file.
                    If filter.SortierungAsc Then
                        fokos = From f In fokos Order By f.Jahrgang, f.LaufendeAktennummer, f.Unterakte, f.Unterkonto
                    Else
                        fokos = From f In fokos Order By f.Jahrgang Descending, f.LaufendeAktennummer Descending, f.Unterakte Descending, f.Unterkonto Descending
                    End If

                    Dim pos As Integer = 0
                    ' Count runs as a separate query before enumeration so progress can report pos
                    ' of total; total counts rows before filter.Check, so rejected rows still
                    ' advance pos.
                    Dim total As Integer = fokos.Count()
                    For Each dbFoko As ZvForderungskonten In fokos
                        If cancelToken.IsCancellationRequested Then
                            Exit For
                        End If
                        pos += 1
                        Dim fokonummer = AssignMethods.GetFokoNummer(dbFoko)
                        DoProgress(pos, total, $"Lade Forderungskonto {fokonummer.AsAnzeige}...")
                        Dim foko As New Forderungskonto(fokonummer, False)
                        AssignMethods.Assign(foko, dbFoko)
                        If filter.Check(foko) Then
                            result.Add(foko)
                        End If
                    Next
                    ' Sent after the loop even when it was left by cancellation, so listeners see
                    ' a full bar in that case too.
                    DoProgress(total, total, String.Empty)
                End Using
            Catch ex As Exception
                errorText = "Es ist ein Fehler beim Lesen der Daten aufgetreten."
                _logger.Error(ex.Message, ex)
            End Try
            _logger.Debug($"FokoManagerDb.LoadBulk2({If(filter?.ToString(), "<leer>")})..{If(result?.Count, 0)}")
            Return result
        End Function

        ''' <summary>
        ''' Obsolete with the error flag like the string overload of Load; converts the string and
        ''' forwards to the ZvAktennummer overload.
        ''' </summary>
        <Obsolete("Überladung mit Aktennummer oder ZvAktennummer verwenden", True)>
        Public Function GetUnterkonten(aktennummer As String) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            Dim fokonummer = Akten.ZvAktennummer.GetFromFileControlFormat(aktennummer)
            Return GetUnterkonten(fokonummer)
        End Function

        ''' <summary>
        ''' Wraps the plain file number into a ZvAktennummer and forwards.
        ''' </summary>
        Public Function GetUnterkonten(aktennummer As Aktennummer) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            Return GetUnterkonten(New ZvAktennummer(aktennummer))
        End Function

        ''' <summary>
        ''' Lists the Unterkonto names of a file's main account: only rows with no Unterakte or
        ''' Unterakte 0 and a non-empty Unterkonto count, sorted by name. Unlike most readers here,
        ''' a database error is logged and rethrown instead of being returned as text.
        ''' </summary>
        Public Function GetUnterkonten(zvAktennummer As ZvAktennummer) As IList(Of String) Implements IFokoManagerIO.GetUnterkonten
            _logger.Debug($"FokoManagerDb.GetUnterkonten({zvAktennummer})..")
            Dim result As IList(Of String) = Nothing
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    result = (From f In context.ZvForderungskonten
                              Where f.Jahrgang = zvAktennummer.Jahrgang AndAlso f.LaufendeAktennummer = zvAktennummer.LaufendeNummer AndAlso
                                    (f.Unterakte Is Nothing OrElse f.Unterakte = 0) AndAlso Not String.IsNullOrEmpty(f.Unterkonto)
                              Order By f.Unterkonto
                              Select f.Unterkonto).ToList()
                End Using
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
                Throw
            End Try
            _logger.Debug($"FokoManagerDb.GetUnterkonten(({zvAktennummer})..{If(result IsNot Nothing, result.Count, 0)}")
            Return result
        End Function

        ''' <summary>
        ''' Wraps LoadAllInternal so that no exception leaves: success carries the loaded results,
        ''' failure an empty sequence and a fixed message, each with its own ResultState value.
        ''' </summary>
        Public Function LoadAll(cancellationToken As CancellationToken) As IFokoCollectionIOResult Implements IFokoManagerIO.LoadAll
            _logger.Debug("FokoManagerDb.LoadAll()..")
            Try
                Dim results = LoadAllInternal(cancellationToken)
                Return New FokoCollectionIOResult(New OperationResult(CType(1, ResultState), ""), results)
            Catch ex As Exception
                _logger.Error("LoadAll Caused Exception", ex)
                Dim message = "Fehler bei der Ermittlung aller Forderungskonten."
                Return New FokoCollectionIOResult(New OperationResult(CType(2, ResultState), message), Enumerable.Empty(Of FokoIOResult)())
            Finally
                _logger.Debug("FokoManagerDb.LoadAll()..done")
            End Try
        End Function

        ''' <summary>
        ''' Loads every account in the table with its bookings and Beteiligte, reporting progress
        ''' per row. Unlike LoadBulk2, a cancellation discards everything loaded so far and returns
        ''' an empty sequence. Each entry gets its own success result keyed by the account's
        ''' ZvAktennummer.
        ''' </summary>
        Private Function LoadAllInternal(token As CancellationToken) As IEnumerable(Of FokoIOResult)
            Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                Dim results As New List(Of FokoIOResult)
                ' First report uses max 1 because the count query has not run yet.
                DoProgress(0, 1, "Bestimme vorhandene Forderungskonten.")
                Dim fokos As IQueryable(Of ZvForderungskonten) = context.ZvForderungskonten.
                    Include(Function(f) f.ZvBuchungen).
                    Include(Function(f) f.ZvFokoStammdaten.ZvFokoBeteiligte)
                Dim pos As Integer = 0
                Dim total As Integer = fokos.Count()
                ' Rows are read while progress is raised per row; event handlers run synchronously
                ' on this thread before the next row is converted.
                For Each dbFoko As ZvForderungskonten In fokos
                    If token.IsCancellationRequested Then
                        Exit For
                    End If
                    pos += 1
                    Dim fokonummer = AssignMethods.GetFokoNummer(dbFoko)
                    DoProgress(pos, total, $"Lade Forderungskonto {fokonummer.AsAnzeige}...")
                    Dim foko As New Forderungskonto(fokonummer, False)
                    AssignMethods.Assign(foko, dbFoko)
                    Dim ioResult As New FokoIOResult(foko.ZvAktennummer, New OperationResult(CType(1, ResultState), ""), foko)
                    results.Add(ioResult)
                Next
                Return If(token.IsCancellationRequested, Enumerable.Empty(Of FokoIOResult)(), results)
            End Using
        End Function

        ''' <summary>
        ''' Builds the range bounds compared in LoadBulk2; the year goes through GetFullYear first.
        ''' Example: full year 2020 and number 7 give 2020 * 100000 + 7 = 202000007, which fits in
        ''' an Integer.
        ''' </summary>
        Private Shared Function GetSortIndex(jahrgang As Integer, lfdNummer As Integer) As Integer
            Return DateUtils.GetFullYear(jahrgang) * LfdFaktor + lfdNummer
        End Function

        ''' <summary>
        ''' Deletes one account and all its dependent rows in one transaction, then its drafts.
        ''' Children go first: each booking's HF details through DeleteHfDetails, then interest,
        ''' payment and fee details, then the booking; then each Beteiligter and its PKA; then the
        ''' account and finally its Stammdaten. Every step calls SaveChanges, but nothing is kept
        ''' unless Commit is reached.
        ''' </summary>
        Private Function DeleteByFileControlFormat(zvAktennummer As String, ByRef errorText As String) As Boolean
            _logger.Debug($"FokoManagerDb.Delete({If(zvAktennummer, "<leer>")})..")
            Dim success As Boolean = True
            Dim fokonummer = Akten.ZvAktennummer.GetFromFileControlFormat(zvAktennummer)
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    Using transaction = context.Database.BeginTransaction()
                        Dim query As IQueryable(Of ZvForderungskonten) = context.ZvForderungskonten.
                            Include(Function(f) f.ZvFokoStammdaten.ZvFokoBeteiligte).
                            Include(Function(f) f.ZvBuchungen)
                        query = ConstraintByFokonummer(fokonummer, query)
                        Dim dbFoko = query.SingleOrDefault()
                        ' Returning here leaves the function at once: a missing account counts as
                        ' success with a message in errorText, and neither the closing debug log
                        ' nor DeleteDrafts runs.
                        If dbFoko Is Nothing Then
                            errorText = $"Das Forderungskontos {fokonummer} wurde nicht gefunden."
                            Return True
                        End If
                        Dim stammdaten As ZvFokoStammdaten
                        ' ToList takes a snapshot first, because each SaveChanges in the loop can
                        ' change the navigation collection being iterated.
                        For Each buchung In dbFoko.ZvBuchungen.ToList()
                            If buchung.ZvHfDetails IsNot Nothing Then
                                Dim hfDetails = buchung.ZvHfDetails
                                DeleteHfDetails(context, hfDetails)
                            End If
                            If buchung.ZvZinsdetails IsNot Nothing Then
                                context.Entry(buchung.ZvZinsdetails).State = EntityState.Deleted
                                context.SaveChanges()
                            End If
                            If buchung.ZvZahlungsdetails IsNot Nothing Then
                                context.Entry(buchung.ZvZahlungsdetails).State = EntityState.Deleted
                                context.SaveChanges()
                            End If
                            If buchung.ZvGebuehrendetails IsNot Nothing Then
                                context.Entry(buchung.ZvGebuehrendetails).State = EntityState.Deleted
                                context.SaveChanges()
                            End If
                            context.Entry(buchung).State = EntityState.Deleted
                            context.SaveChanges()
                        Next
                        For Each beteiligter In dbFoko.ZvFokoStammdaten.ZvFokoBeteiligte.ToList()
                            ' The PKA reference is read before the participant is marked deleted;
                            ' the participant is saved as deleted before its PKA is marked, and
                            ' that PKA deletion is saved by the next SaveChanges.
                            Dim pka = beteiligter.ZvPkaBeteiligte
                            context.Entry(beteiligter).State = EntityState.Deleted
                            If pka IsNot Nothing Then
                                context.SaveChanges()
                                context.Entry(pka).State = EntityState.Deleted
                            End If
                        Next
                        context.SaveChanges()
                        ' The Stammdaten reference is kept before the account is deleted, because
                        ' the account is the row that links to it; the account is removed first,
                        ' then the Stammdaten.
                        stammdaten = dbFoko.ZvFokoStammdaten
                        context.Entry(dbFoko).State = EntityState.Deleted
                        context.SaveChanges()
                        context.Entry(stammdaten).State = EntityState.Deleted
                        context.SaveChanges()
                        transaction.Commit()
                    End Using
                End Using
                success = True
            Catch ex As Exception
                errorText = $"Es ist ein Fehler beim Löschen des Forderungskontos {fokonummer} aufgetreten."
                _logger.Error(ex.Message, ex)
                success = False
            End Try
            _logger.Debug($"FokoManagerDb.Delete({If(zvAktennummer, "<leer>")})..{success}")
            ' Drafts are removed only after a committed delete; a draft failure does not change
            ' the returned success, it is logged and appended to errorText, on a new line when
            ' errorText already holds text.
            If success Then
                Dim draftResult = DeleteDrafts(fokonummer)
                If Not draftResult.Good Then
                    Dim message = $"Forderungskonto {fokonummer.AsAnzeige}, Fehler bei Löschung von Entwürfen ({draftResult.Message})"
                    _logger.Error(message)
                    errorText = errorText & If(Not String.IsNullOrWhiteSpace(errorText), vbCrLf, String.Empty) & message
                End If
            End If
            Return success
        End Function

        ''' <summary>
        ''' Removes an HF detail row and then each linked sub-detail row that is present, saving
        ''' after each. The HF row goes first because it holds the references to the sub-detail
        ''' rows, which InsertHfDetails creates before it.
        ''' </summary>
        Private Shared Sub DeleteHfDetails(context As SelvoLioContext, hf As ZvHfDetails)
            context.Entry(hf).State = EntityState.Deleted
            context.SaveChanges()
            If hf.ZvHfZyklusdetails IsNot Nothing Then
                context.Entry(hf.ZvHfZyklusdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If hf.ZvHfMietdetails IsNot Nothing Then
                context.Entry(hf.ZvHfMietdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If hf.ZvHfVerbraucherkreditdetails IsNot Nothing Then
                context.Entry(hf.ZvHfVerbraucherkreditdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If hf.ZvHfAbtretungsdetails IsNot Nothing Then
                context.Entry(hf.ZvHfAbtretungsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If hf.ZvHfVertragsdetails IsNot Nothing Then
                context.Entry(hf.ZvHfVertragsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' True if at least one row matches the number under the rules of ConstraintByFokonummer;
        ''' any database error is logged and reported as False, the same answer as for a missing
        ''' account.
        ''' </summary>
        Private Function ExistsByFileControlFormat(zvAktennummer As String) As Boolean
            _logger.Debug($"FokoManagerDb.Exists({If(zvAktennummer, "<leer>")})..")
            Dim result As Boolean = True
            Dim fokonummer = Akten.ZvAktennummer.GetFromFileControlFormat(zvAktennummer)
            DateUtils.GetFullYear(fokonummer.Jahrgang)
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    result = ConstraintByFokonummer(fokonummer, context.ZvForderungskonten).Any()
                End Using
            Catch ex As Exception
                _logger.Error(ex.Message, ex)
                result = False
            End Try
            _logger.Debug($"FokoManagerDb.Exists({If(zvAktennummer, "<leer>")})..{result}")
            Return result
        End Function

        ''' <summary>
        ''' Inserts a new account or updates the stored one inside one transaction, matching by
        ''' foko.ZvAktennummer. Validation errors are gathered into errorText and any other error
        ''' yields a generic message; either way nothing is committed and False is returned.
        ''' </summary>
        Public Function Save(foko As Forderungskonto, ByRef errorText As String) As Boolean Implements IFokoManagerIO.Save
            _logger.Debug($"FokoManagerDb.Save({If(foko?.ToString(), "<leer>")})..")
            Dim result As Boolean = True
            Try
                Using context As New SelvoLioContext(_entityFrameworkConnectionString)
                    Using transaction = context.Database.BeginTransaction()
                        Dim query As IQueryable(Of ZvForderungskonten) = context.ZvForderungskonten.
                            Include(Function(f) f.ZvFokoStammdaten.ZvFokoBeteiligte).
                            Include(Function(f) f.ZvBuchungen)
                        query = ConstraintByFokonummer(foko.ZvAktennummer, query)
                        Dim dbFoko = query.SingleOrDefault()
                        If dbFoko Is Nothing Then
                            InsertFoko(context, foko)
                        Else
                            UpdateFoko(context, dbFoko, foko)
                        End If
                        transaction.Commit()
                    End Using
                End Using
                result = True
            Catch ex As DbEntityValidationException
                Dim message As New StringBuilder()
                message.AppendLine($"Das Forderungskonto {foko.ZvAktennummer.AsAnzeige} konnte nicht gespeichert werden.")
                Dim separator = ""
                ' Joins all messages of all failing entities on one line after the header.
                ' Example: two errors A and B give the header line followed by "A, B".
                For Each validationResult In ex.EntityValidationErrors
                    For Each validationError In validationResult.ValidationErrors
                        message.Append($"{separator}{validationError.ErrorMessage}")
                        separator = ", "
                    Next
                Next
                errorText = message.ToString()
                _logger.Error(errorText)
                _logger.Error(ex.Message, ex)
                result = False
            Catch ex As Exception
                errorText = $"Es ist ein Fehler beim Speichern des Forderungskontos {foko.ZvAktennummer} aufgetreten."
                _logger.Error(ex.Message, ex)
                result = False
            End Try
            _logger.Debug($"FokoManagerDb.Save({If(foko?.ToString(), "<leer>")})..{result}")
            Return result
        End Function

        ''' <summary>
        ''' Inserts participants in list order with Reihenfolge 1, 2, 3 and so on, each without a
        ''' PKA; the caller attaches the PKA afterwards to the first returned participant only.
        ''' Example: three Gläubiger get positions 1 to 3, and the separate Schuldner call starts
        ''' again at 1.
        ''' </summary>
        Private Shared Function InsertBeteiligte(context As SelvoLioContext, stammdatenId As Integer, beteiligte As ColFokoBeteiligte) As IEnumerable(Of ZvFokoBeteiligte)
            Dim result As New List(Of ZvFokoBeteiligte)
            Dim dbBeteiligter As ZvFokoBeteiligte
            Dim pos As Short = 1
            For Each beteiligter As ClsFokoBeteiligter In beteiligte
                dbBeteiligter = InsertBeteiligter(context, stammdatenId, pos, beteiligter, Nothing)
                result.Add(dbBeteiligter)
                pos += 1S
            Next
            context.SaveChanges()
            Return result
        End Function

        ''' <summary>
        ''' The PKA row is created first, only when one is given and its PkaTyp is not 0, so the
        ''' participant can reference it when saved. Reihenfolge and FokoStammdatenID are set after
        ''' AssignMethods, so they win over anything it copies.
        ''' </summary>
        Private Shared Function InsertBeteiligter(context As SelvoLioContext, stammdatenId As Integer, pos As Short, beteiligter As ClsFokoBeteiligter, pka As ClsFokoStammdaten.ParteiKraftAmtes) As ZvFokoBeteiligte
            Dim dbPka As ZvPkaBeteiligte = Nothing
            If pka IsNot Nothing AndAlso pka.PkaTyp <> 0 Then
                dbPka = New ZvPkaBeteiligte()
                AssignMethods.Assign(dbPka, pka)
                context.ZvPkaBeteiligte.Add(dbPka)
                context.SaveChanges()
            End If
            Dim dbBeteiligter As New ZvFokoBeteiligte()
            AssignMethods.Assign(dbBeteiligter, beteiligter)
            dbBeteiligter.FokoStammdatenID = stammdatenId
            dbBeteiligter.Reihenfolge = pos
            dbBeteiligter.ZvPkaBeteiligte = dbPka
            context.ZvFokoBeteiligte.Add(dbBeteiligter)
            context.SaveChanges()
            Return dbBeteiligter
        End Function

        ''' <summary>
        ''' Attaches a PKA to an already saved participant; PkaTyp 0 means no PKA, and nothing is
        ''' written.
        ''' </summary>
        Private Shared Sub InsertPkaBeteiligter(context As SelvoLioContext, pka As ClsFokoStammdaten.ParteiKraftAmtes, beteiligter As ZvFokoBeteiligte)
            If pka.PkaTyp <> 0 Then
                Dim dbPka As New ZvPkaBeteiligte()
                AssignMethods.Assign(dbPka, pka)
                beteiligter.ZvPkaBeteiligte = dbPka
                context.ZvPkaBeteiligte.Add(dbPka)
                context.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Saves the Stammdaten first so its ID exists for the participant rows; Gläubiger and then
        ''' Schuldner are inserted, and each side's PKA goes to that side's first participant. A
        ''' side without participants gets no PKA row, even if one is set.
        ''' </summary>
        Private Shared Function InsertStammdaten(context As SelvoLioContext, stammdaten As ClsFokoStammdaten) As ZvFokoStammdaten
            Dim dbStammdaten As New ZvFokoStammdaten()
            AssignMethods.Assign(dbStammdaten, stammdaten)
            context.ZvFokoStammdaten.Add(dbStammdaten)
            context.SaveChanges()
            Dim ersterBeteiligter = InsertBeteiligte(context, dbStammdaten.ID, stammdaten.Gläubiger).FirstOrDefault()
            If ersterBeteiligter IsNot Nothing Then
                InsertPkaBeteiligter(context, stammdaten.PkaGläubiger, ersterBeteiligter)
            End If
            ersterBeteiligter = InsertBeteiligte(context, dbStammdaten.ID, stammdaten.Schuldner).FirstOrDefault()
            If ersterBeteiligter IsNot Nothing Then
                InsertPkaBeteiligter(context, stammdaten.PkaSchuldner, ersterBeteiligter)
            End If
            Return dbStammdaten
        End Function

        ''' <summary>
        ''' Interest details are written for every booking except when GetZinskennungFromZinsart
        ''' returns one fixed Zinsart value.
        ''' </summary>
        Private Shared Function IsZinsdetailsNeeded(buchung As ClsFokoBuchung) As Boolean
            Return Not (buchung.GetZinskennungFromZinsart() = CType(5, Selvolio.ZV.Core.Zinsart))
        End Function

        ''' <summary>
        ''' Payment details exist for payments and for reductions or increases, as classified by the
        ''' Buchungsart extension methods.
        ''' </summary>
        Private Shared Function IsZahlungsdetailsNeeded(buchung As ClsFokoBuchung) As Boolean
            Return buchung.Buchungsart.IsZahlung() OrElse buchung.Buchungsart.IsReduzierungErhoehung()
        End Function

        Private Shared Function IsHfDetailsNeeded(buchung As ClsFokoBuchung) As Boolean
            Return buchung.Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung
        End Function

        ''' <summary>
        ''' A fee detail row is needed as soon as any one of these fields carries a value; a booking
        ''' with only Auslagen 5 gets one, while a booking with all amounts 0, blank texts, not
        ''' booked to the Aktenkonto and no Stornodatum gets none.
        ''' </summary>
        Private Shared Function IsGebührendetailsNeeded(buchung As ClsFokoBuchung) As Boolean
            Return buchung.Gegenstandswert > 0 OrElse
                buchung.Berechnungsgrundlage <> 0 OrElse
                Not SystemExtensions.IsNullOrWhiteSpace(buchung.Rechnungsnummer) OrElse
                Not SystemExtensions.IsNullOrWhiteSpace(buchung.Maßnahme) OrElse
                buchung.Zehntelsatz > 0 OrElse
                buchung.TzvRaQuote > 0 OrElse
                buchung.TzvRaGebühr > 0 OrElse
                buchung.TzvBeQuote > 0 OrElse
                buchung.TzvBeGebühr > 0 OrElse
                buchung.Mehrwertsteuer > 0 OrElse
                buchung.Auslagen > 0 OrElse
                buchung.GebuchtInAktenkonto OrElse
                buchung.Stornodatum.HasValue
        End Function

        ''' <summary>
        ''' Each present info object becomes its own row, saved before being linked so the HF row
        ''' can reference it; cyclic claims get a cycle row filled from the booking itself. The HF
        ''' row is filled from the booking last and saved after all links are set.
        ''' </summary>
        Private Shared Function InsertHfDetails(context As SelvoLioContext, buchung As ClsFokoBuchung) As ZvHfDetails
            Dim hfDetails As New ZvHfDetails()
            If buchung.Abtretungsinfo IsNot Nothing Then
                Dim abtretung As New ZvHfAbtretungsdetails()
                AssignMethods.Assign(abtretung, buchung.Abtretungsinfo)
                context.ZvHfAbtretungsdetails.Add(abtretung)
                context.SaveChanges()
                hfDetails.ZvHfAbtretungsdetails = abtretung
            End If
            If buchung.Mietinfo IsNot Nothing Then
                Dim miete As New ZvHfMietdetails()
                AssignMethods.Assign(miete, buchung.Mietinfo)
                context.ZvHfMietdetails.Add(miete)
                context.SaveChanges()
                hfDetails.ZvHfMietdetails = miete
            End If
            If buchung.Verbraucherkreditinfo IsNot Nothing Then
                Dim verbraucherkredit As New ZvHfVerbraucherkreditdetails()
                AssignMethods.Assign(verbraucherkredit, buchung.Verbraucherkreditinfo)
                context.ZvHfVerbraucherkreditdetails.Add(verbraucherkredit)
                context.SaveChanges()
                hfDetails.ZvHfVerbraucherkreditdetails = verbraucherkredit
            End If
            If buchung.Vertraginfo IsNot Nothing Then
                Dim vertrag As New ZvHfVertragsdetails()
                AssignMethods.Assign(vertrag, buchung.Vertraginfo)
                context.ZvHfVertragsdetails.Add(vertrag)
                context.SaveChanges()
                hfDetails.ZvHfVertragsdetails = vertrag
            End If
            If buchung.IsZyklischeForderung() Then
                Dim zyklus As New ZvHfZyklusdetails()
                AssignMethods.Assign(zyklus, buchung)
                context.ZvHfZyklusdetails.Add(zyklus)
                context.SaveChanges()
                hfDetails.ZvHfZyklusdetails = zyklus
            End If
            AssignMethods.Assign(hfDetails, buchung)
            context.ZvHfDetails.Add(hfDetails)
            context.SaveChanges()
            Return hfDetails
        End Function

        ''' <summary>
        ''' LaufendeNummer is set after InsertBuchung has already saved each row, so the final
        ''' SaveChanges is what stores the positions 1, 2, 3 and so on in list order.
        ''' </summary>
        Private Shared Function InsertBuchungen(context As SelvoLioContext, fokoId As Integer, buchungen As ColFokoBuchungen) As IEnumerable(Of ZvBuchungen)
            Dim result As New List(Of ZvBuchungen)
            Dim dbBuchung As ZvBuchungen
            Dim pos As Integer = 1
            For Each buchung As ClsFokoBuchung In buchungen
                dbBuchung = InsertBuchung(context, fokoId, buchung)
                dbBuchung.LaufendeNummer = pos
                result.Add(dbBuchung)
                pos += 1
            Next
            context.SaveChanges()
            Return result
        End Function

        ''' <summary>
        ''' Detail rows are created only where the Is*Needed tests ask for them, each saved before
        ''' being linked. The booking is filled from the item after the links are set, and FokoID is
        ''' set last so it refers to the account passed in.
        ''' </summary>
        Private Shared Function InsertBuchung(context As SelvoLioContext, fokoId As Integer, item As ClsFokoBuchung) As ZvBuchungen
            Dim dbBuchung As New ZvBuchungen()
            If IsZahlungsdetailsNeeded(item) Then
                Dim zahlung As New ZvZahlungsdetails()
                AssignMethods.Assign(zahlung, item)
                context.ZvZahlungsdetails.Add(zahlung)
                context.SaveChanges()
                dbBuchung.ZvZahlungsdetails = zahlung
            End If
            If IsGebührendetailsNeeded(item) Then
                Dim gebuehren As New ZvGebuehrendetails()
                AssignMethods.Assign(gebuehren, item)
                context.ZvGebuehrendetails.Add(gebuehren)
                context.SaveChanges()
                dbBuchung.ZvGebuehrendetails = gebuehren
            End If
            If IsZinsdetailsNeeded(item) Then
                Dim zinsen As New ZvZinsdetails()
                AssignMethods.Assign(zinsen, item)
                context.ZvZinsdetails.Add(zinsen)
                context.SaveChanges()
                dbBuchung.ZvZinsdetails = zinsen
            End If
            If IsHfDetailsNeeded(item) Then
                dbBuchung.ZvHfDetails = InsertHfDetails(context, item)
            End If
            AssignMethods.Assign(dbBuchung, item)
            dbBuchung.FokoID = fokoId
            context.ZvBuchungen.Add(dbBuchung)
            context.SaveChanges()
            Return dbBuchung
        End Function

        ''' <summary>
        ''' Order: copy the account fields, insert the Stammdaten tree, save the account so its ID
        ''' exists, then insert the bookings under that ID.
        ''' </summary>
        Private Shared Function InsertFoko(context As SelvoLioContext, foko As Forderungskonto) As ZvForderungskonten
            Dim dbFoko As New ZvForderungskonten()
            AssignMethods.Assign(dbFoko, foko)
            dbFoko.ZvFokoStammdaten = InsertStammdaten(context, foko.Stammdaten)
            context.ZvForderungskonten.Add(dbFoko)
            context.SaveChanges()
            InsertBuchungen(context, dbFoko.ID, foko.Buchungen)
            Return dbFoko
        End Function

        ''' <summary>
        ''' Overwrites the Stammdaten fields, then reconciles Beteiligte and then Buchungen; the
        ''' stored rows compared against come from the Include calls in Save.
        ''' </summary>
        Private Shared Sub UpdateFoko(context As SelvoLioContext, entityFoko As ZvForderungskonten, foko As Forderungskonto)
            AssignMethods.Assign(entityFoko.ZvFokoStammdaten, foko.Stammdaten)
            context.SaveChanges()
            UpdateBeteiligte(context, entityFoko, foko)
            UpdateBuchungen(context, entityFoko, foko)
        End Sub

        ''' <summary>
        ''' Updates a participant and its position, then brings its PKA in line: a PKA with PkaTyp
        ''' other than 0 updates the stored row or adds a new one, while no PKA or PkaTyp 0 deletes
        ''' a stored one.
        ''' </summary>
        Private Shared Sub UpdateBeteiligter(context As SelvoLioContext, pos As Short, dbItem As ZvFokoBeteiligte, item As ClsFokoBeteiligter, pka As ClsFokoStammdaten.ParteiKraftAmtes)
            AssignMethods.Assign(dbItem, item)
            dbItem.Reihenfolge = pos
            If pka IsNot Nothing AndAlso pka.PkaTyp <> 0 Then
                Dim dbPka = If(dbItem.ZvPkaBeteiligte, New ZvPkaBeteiligte())
                AssignMethods.Assign(dbPka, pka)
                If dbItem.ZvPkaBeteiligte Is Nothing Then
                    context.ZvPkaBeteiligte.Add(dbPka)
                    context.SaveChanges()
                End If
                dbItem.ZvPkaBeteiligte = dbPka
                context.SaveChanges()
            ElseIf dbItem.ZvPkaBeteiligte IsNot Nothing Then
                context.Entry(dbItem.ZvPkaBeteiligte).State = EntityState.Deleted
                context.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the wanted participant list, Gläubiger first and then Schuldner with positions
        ''' restarting at 1 for each side, pairing each side's PKA only with its first participant.
        ''' Stored rows the comparer finds nowhere in this list go to a free queue; each wanted
        ''' entry then updates the matching kept row, or else reuses the next free row, or else
        ''' inserts a new row. Free rows left over are deleted together with their PKA.
        ''' </summary>
        Private Shared Sub UpdateBeteiligte(context As SelvoLioContext, entityFoko As ZvForderungskonten, foko As Forderungskonto)
            Dim pos As Short = 1
            Dim beteiligte As New List(Of Tuple(Of ClsFokoBeteiligter, ClsFokoStammdaten.ParteiKraftAmtes))
            Dim neueBeteiligte As New List(Of ZvFokoBeteiligte)
            Dim dbBeteiligter As ZvFokoBeteiligte
            Dim pka As ClsFokoStammdaten.ParteiKraftAmtes = foko.Stammdaten.PkaGläubiger
            For Each glaeubiger As ClsFokoBeteiligter In foko.Stammdaten.Gläubiger
                dbBeteiligter = New ZvFokoBeteiligte()
                AssignMethods.Assign(dbBeteiligter, glaeubiger)
                dbBeteiligter.Reihenfolge = pos
                neueBeteiligte.Add(dbBeteiligter)
                pos += 1S
                beteiligte.Add(New Tuple(Of ClsFokoBeteiligter, ClsFokoStammdaten.ParteiKraftAmtes)(glaeubiger, pka))
                ' Clearing pka after the first entry gives later participants Nothing, which makes
                ' UpdateBeteiligter delete any PKA they had.
                pka = Nothing
            Next
            pos = 1
            pka = foko.Stammdaten.PkaSchuldner
            For Each schuldner As ClsFokoBeteiligter In foko.Stammdaten.Schuldner
                dbBeteiligter = New ZvFokoBeteiligte()
                AssignMethods.Assign(dbBeteiligter, schuldner)
                dbBeteiligter.Reihenfolge = pos
                neueBeteiligte.Add(dbBeteiligter)
                pos += 1S
                beteiligte.Add(New Tuple(Of ClsFokoBeteiligter, ClsFokoStammdaten.ParteiKraftAmtes)(schuldner, pka))
                pka = Nothing
            Next
            ' Except uses BeteiligterComparer; the result is materialised so the queue and the
            ' kept set are fixed before any row changes.
            Dim entfernte = entityFoko.ZvFokoStammdaten.ZvFokoBeteiligte.Except(neueBeteiligte, _cmpBeteiligter).ToList()
            Dim frei As New Queue(Of ZvFokoBeteiligte)(entfernte)
            Dim verbliebene = entityFoko.ZvFokoStammdaten.ZvFokoBeteiligte.Except(entfernte)
            Dim vorhanden As ZvFokoBeteiligte
            For index = 0 To neueBeteiligte.Count - 1
                Dim neu = neueBeteiligte(index)
                vorhanden = (From b In verbliebene Where b.ID = neu.ID Select b).SingleOrDefault()
                If vorhanden Is Nothing Then
                    If frei.Count > 0 Then
                        vorhanden = frei.Dequeue()
                        UpdateBeteiligter(context, neu.Reihenfolge, vorhanden, beteiligte(index).Item1, beteiligte(index).Item2)
                    Else
                        ' New rows get the Stammdaten ID from the account and the position of the
                        ' wanted entry.
                        InsertBeteiligter(context, entityFoko.FokoStammdatenID, neu.Reihenfolge, beteiligte(index).Item1, beteiligte(index).Item2)
                    End If
                Else
                    UpdateBeteiligter(context, neu.Reihenfolge, vorhanden, beteiligte(index).Item1, beteiligte(index).Item2)
                End If
                context.SaveChanges()
            Next
            ' Each leftover participant is marked deleted; its PKA, if any, is marked as well and
            ' saved right away.
            For Each rest In frei
                context.Entry(rest).State = EntityState.Deleted
                If rest.ZvPkaBeteiligte IsNot Nothing Then
                    context.Entry(rest.ZvPkaBeteiligte).State = EntityState.Deleted
                    context.SaveChanges()
                End If
            Next
            context.SaveChanges()
        End Sub

        ''' <summary>
        ''' Refreshes the HF row, then treats each sub-detail alike: info present reuses the stored
        ''' row or adds and saves a new one before linking it, info absent deletes a stored row.
        ''' Cycle details follow IsZyklischeForderung instead of an info object.
        ''' </summary>
        Private Shared Sub UpdateHfDetails(context As SelvoLioContext, dbItem As ZvHfDetails, item As ClsFokoBuchung)
            AssignMethods.Assign(dbItem, item)
            If item.Mietinfo IsNot Nothing Then
                Dim miete = If(dbItem.ZvHfMietdetails, New ZvHfMietdetails())
                AssignMethods.Assign(miete, item.Mietinfo)
                If dbItem.ZvHfMietdetails Is Nothing Then
                    context.ZvHfMietdetails.Add(miete)
                    context.SaveChanges()
                End If
                dbItem.ZvHfMietdetails = miete
            ElseIf dbItem.ZvHfMietdetails IsNot Nothing Then
                context.Entry(dbItem.ZvHfMietdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If item.Verbraucherkreditinfo IsNot Nothing Then
                Dim verbraucherkredit = If(dbItem.ZvHfVerbraucherkreditdetails, New ZvHfVerbraucherkreditdetails())
                AssignMethods.Assign(verbraucherkredit, item.Verbraucherkreditinfo)
                If dbItem.ZvHfVerbraucherkreditdetails Is Nothing Then
                    context.ZvHfVerbraucherkreditdetails.Add(verbraucherkredit)
                    context.SaveChanges()
                End If
                dbItem.ZvHfVerbraucherkreditdetails = verbraucherkredit
            ElseIf dbItem.ZvHfVerbraucherkreditdetails IsNot Nothing Then
                context.Entry(dbItem.ZvHfVerbraucherkreditdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If item.Abtretungsinfo IsNot Nothing Then
                Dim abtretung = If(dbItem.ZvHfAbtretungsdetails, New ZvHfAbtretungsdetails())
                AssignMethods.Assign(abtretung, item.Abtretungsinfo)
                If dbItem.ZvHfAbtretungsdetails Is Nothing Then
                    context.ZvHfAbtretungsdetails.Add(abtretung)
                    context.SaveChanges()
                End If
                dbItem.ZvHfAbtretungsdetails = abtretung
            ElseIf dbItem.ZvHfAbtretungsdetails IsNot Nothing Then
                context.Entry(dbItem.ZvHfAbtretungsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If item.Vertraginfo IsNot Nothing Then
                Dim vertrag = If(dbItem.ZvHfVertragsdetails, New ZvHfVertragsdetails())
                AssignMethods.Assign(vertrag, item.Vertraginfo)
                If dbItem.ZvHfVertragsdetails Is Nothing Then
                    context.ZvHfVertragsdetails.Add(vertrag)
                    context.SaveChanges()
                End If
                dbItem.ZvHfVertragsdetails = vertrag
            ElseIf dbItem.ZvHfVertragsdetails IsNot Nothing Then
                context.Entry(dbItem.ZvHfVertragsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If item.IsZyklischeForderung() Then
                Dim zyklus = If(dbItem.ZvHfZyklusdetails, New ZvHfZyklusdetails())
                AssignMethods.Assign(zyklus, item)
                If dbItem.ZvHfZyklusdetails Is Nothing Then
                    context.ZvHfZyklusdetails.Add(zyklus)
                    context.SaveChanges()
                End If
                dbItem.ZvHfZyklusdetails = zyklus
            ElseIf dbItem.ZvHfZyklusdetails IsNot Nothing Then
                context.Entry(dbItem.ZvHfZyklusdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Same pattern as UpdateHfDetails for payment, fee and interest details, driven by the
        ''' Is*Needed tests; HF details are inserted, updated or deleted as a whole. The booking
        ''' fields and FokoID are written last and saved.
        ''' </summary>
        Private Shared Sub UpdateBuchung(context As SelvoLioContext, fokoId As Integer, dbItem As ZvBuchungen, item As ClsFokoBuchung)
            If IsZahlungsdetailsNeeded(item) Then
                Dim zahlung = If(dbItem.ZvZahlungsdetails, New ZvZahlungsdetails())
                AssignMethods.Assign(zahlung, item)
                If dbItem.ZvZahlungsdetails Is Nothing Then
                    context.ZvZahlungsdetails.Add(zahlung)
                    context.SaveChanges()
                End If
                dbItem.ZvZahlungsdetails = zahlung
            ElseIf dbItem.ZvZahlungsdetails IsNot Nothing Then
                context.Entry(dbItem.ZvZahlungsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If IsGebührendetailsNeeded(item) Then
                Dim gebuehren = If(dbItem.ZvGebuehrendetails, New ZvGebuehrendetails())
                AssignMethods.Assign(gebuehren, item)
                If dbItem.ZvGebuehrendetails Is Nothing Then
                    context.ZvGebuehrendetails.Add(gebuehren)
                    context.SaveChanges()
                End If
                dbItem.ZvGebuehrendetails = gebuehren
            ElseIf dbItem.ZvGebuehrendetails IsNot Nothing Then
                context.Entry(dbItem.ZvGebuehrendetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If IsZinsdetailsNeeded(item) Then
                Dim zinsen = If(dbItem.ZvZinsdetails, New ZvZinsdetails())
                AssignMethods.Assign(zinsen, item)
                If dbItem.ZvZinsdetails Is Nothing Then
                    context.ZvZinsdetails.Add(zinsen)
                    context.SaveChanges()
                End If
                dbItem.ZvZinsdetails = zinsen
            ElseIf dbItem.ZvZinsdetails IsNot Nothing Then
                context.Entry(dbItem.ZvZinsdetails).State = EntityState.Deleted
                context.SaveChanges()
            End If
            If IsHfDetailsNeeded(item) Then
                If dbItem.ZvHfDetails Is Nothing Then
                    dbItem.ZvHfDetails = InsertHfDetails(context, item)
                Else
                    UpdateHfDetails(context, dbItem.ZvHfDetails, item)
                End If
            ElseIf dbItem.ZvHfDetails IsNot Nothing Then
                DeleteHfDetails(context, dbItem.ZvHfDetails)
            End If
            AssignMethods.Assign(dbItem, item)
            dbItem.FokoID = fokoId
            context.SaveChanges()
        End Sub

        ''' <summary>
        ''' Works like UpdateBeteiligte for bookings: positions 1, 2, 3 in list order, stored rows
        ''' not found by BuchungComparer go to a free queue and are reused in order, extra bookings
        ''' are inserted, and leftover free rows are deleted. Example: three stored rows, none
        ''' found, and two wanted bookings reuse the first two rows and delete the third.
        ''' </summary>
        Private Shared Sub UpdateBuchungen(context As SelvoLioContext, entityFoko As ZvForderungskonten, foko As Forderungskonto)
            Dim pos As Integer = 1
            Dim neueBuchungen As New List(Of ZvBuchungen)
            Dim dbBuchung As ZvBuchungen
            For Each buchung As ClsFokoBuchung In foko.Buchungen
                dbBuchung = New ZvBuchungen()
                AssignMethods.Assign(dbBuchung, buchung)
                dbBuchung.LaufendeNummer = pos
                neueBuchungen.Add(dbBuchung)
                pos += 1
            Next
            Dim entfernte = entityFoko.ZvBuchungen.Except(neueBuchungen, _cmpBuchung).ToList()
            Dim frei As New Queue(Of ZvBuchungen)(entfernte)
            Dim verbliebene = entityFoko.ZvBuchungen.Except(entfernte)
            Dim vorhanden As ZvBuchungen
            ' Runs over the same indexes as neueBuchungen, which holds one entry per booking.
            For index = 0 To foko.Buchungen.Count - 1
                Dim neu = neueBuchungen(index)
                vorhanden = (From b In verbliebene Where b.ID = neu.ID Select b).SingleOrDefault()
                If vorhanden Is Nothing Then
                    If frei.Count > 0 Then
                        vorhanden = frei.Dequeue()
                        UpdateBuchung(context, entityFoko.ID, vorhanden, foko.Buchungen(index))
                    Else
                        neu = InsertBuchung(context, entityFoko.ID, foko.Buchungen(index))
                    End If
                Else
                    UpdateBuchung(context, entityFoko.ID, vorhanden, foko.Buchungen(index))
                End If
                context.SaveChanges()
            Next
            For Each rest In frei
                context.Entry(rest).State = EntityState.Deleted
            Next
            context.SaveChanges()
        End Sub

        ''' <summary>
        ''' Equality for participant rows: the same instance or the same ID counts as equal, and
        ''' Nothing equals only Nothing.
        ''' </summary>
        Friend Class BeteiligterComparer
            Implements IEqualityComparer(Of ZvFokoBeteiligte)

            Public Overloads Function Equals(x As ZvFokoBeteiligte, y As ZvFokoBeteiligte) As Boolean Implements IEqualityComparer(Of ZvFokoBeteiligte).Equals
                If Object.ReferenceEquals(x, y) Then
                    Return True
                ElseIf x Is Nothing OrElse y Is Nothing Then
                    Return False
                Else
                    Return x.ID = y.ID
                End If
            End Function

            Public Overloads Function GetHashCode(obj As ZvFokoBeteiligte) As Integer Implements IEqualityComparer(Of ZvFokoBeteiligte).GetHashCode
                If obj Is Nothing Then
                    Return 0
                Else
                    Return New With {Key obj.ID, Key obj.Adressnummer, Key obj.Beteiligtenart, Key obj.Reihenfolge}.GetHashCode()
                End If
            End Function
        End Class

        ''' <summary>
        ''' Equality for booking rows by instance or by ID, with Nothing equal only to Nothing.
        ''' </summary>
        Friend Class BuchungComparer
            Implements IEqualityComparer(Of ZvBuchungen)

            Public Overloads Function Equals(x As ZvBuchungen, y As ZvBuchungen) As Boolean Implements IEqualityComparer(Of ZvBuchungen).Equals
                If Object.ReferenceEquals(x, y) Then
                    Return True
                ElseIf x Is Nothing OrElse y Is Nothing Then
                    Return False
                Else
                    Return x.ID = y.ID
                End If
            End Function

            Public Overloads Function GetHashCode(obj As ZvBuchungen) As Integer Implements IEqualityComparer(Of ZvBuchungen).GetHashCode
                If obj Is Nothing Then
                    Return 0
                Else
                    Return New With {Key obj.ID, Key obj.Betrag, Key obj.Buchungsart, Key obj.Buchungsdatum, Key obj.GeaendertVon, Key obj.Geandert, Key obj.ErstelltVon, Key obj.Erstellt, Key obj.Eurobuchung, Key obj.Storniert, Key obj.Schuldnerzuordnung, Key obj.Buchungstext, Key obj.LaufendeNummer}.GetHashCode()
                End If
            End Function
        End Class

    End Class
End Namespace
