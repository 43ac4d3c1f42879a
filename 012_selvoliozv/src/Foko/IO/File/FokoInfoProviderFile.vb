' Finds the receivable accounts (ZvAktennummer) and the address numbers of their parties from the
' text files in the pool directory, and computes balances and inactivity through the
' IFokoManagerIO returned by LibFactory. GetAllZFiles picks the directory layout from Speicherort,
' GetAllZFilesFromDirectory keeps only names matching _fileNameRegex, and GetFokoBeteiligteFomFile
' scans each file for account-number lines, each followed by a fixed-size master-data record.
' Balance and inactivity queries load and recalculate each account. Most public methods report
' failure as a LoadResult or BulkLoadResult instead of throwing.
Imports System.Text.RegularExpressions
Imports selvolio.zv.Akten
Imports Selvolio.ZV.Core
Imports galvolin.common.ramain
Imports talrevik

Namespace Foko.IO.File
Partial Friend Class FokoInfoProviderFile
    Implements IFokoInfoProvider

    ''' <summary>
    ''' Matches a path ending in a backslash and exactly two digits, such as "...\zvtneu\05".
    ''' </summary>
    Private Const _zvtneuDirectoryPattern As String = "\\\d\d$"
    ''' <summary>
    ''' For "12z-3" this gives hunderter "12" and uknr "3". For "12z" the optional uknr group stays
    ''' empty.
    ''' </summary>
    Private Const _fileNamePattern As String = "^(?<hunderter>\d\d)z(?<unterkonto>-(?<uknr>\d{1,2}))?$"
    ''' <summary>
    ''' For "123/21-2z*" this gives running 123, year 21 and unternummer 2. For "123/21z" the
    ''' unternummer group is empty, and GetZvAktennummerFromMatch turns that into 0.
    ''' </summary>
    Private Const _zvNumberPattern As String = "^(?<running>\d+)/(?<year>\d\d)(?<unterakte>-(?<unternummer>\d+))?z\*?$"
    ''' <summary>
    ''' A comma-separated digit list ending in "*" or "*0". For "12,34*0" the numbers group is
    ''' "12,34".
    ''' </summary>
    Private Const _schuldnerPattern As String = "^(?<numbers>\d+(,\d+)*)\*(0)?$"
    Private Const _glaeubgerPattern As String = "^\d+(,\d+)*$"
    ''' <summary>
    ''' Needs at least one character after the asterisk, beginning with a space. "7* Name" yields
    ''' number 7, but a bare "7*" does not match.
    ''' </summary>
    Private Const _pkaPattern As String = "^(?<number>\d+)\*( .+)$"

    ''' <summary>
    ''' The instances are built once per type and shared by every FokoInfoProviderFile, including
    ''' the Shared helper methods.
    ''' </summary>
    Private Shared ReadOnly _zvtneuDirectoryRegex As Regex = New Regex(_zvtneuDirectoryPattern)
    Private Shared ReadOnly _fileNameRegex As Regex = New Regex(_fileNamePattern)
    Private Shared ReadOnly _zvNumberRegex As Regex = New Regex(_zvNumberPattern)
    Private Shared ReadOnly _schuldnerRegex As Regex = New Regex(_schuldnerPattern)
    Private Shared ReadOnly _glaeubgerRegex As Regex = New Regex(_glaeubgerPattern)
    Private Shared ReadOnly _pkaRegex As Regex = New Regex(_pkaPattern)

    ''' <summary>
    ''' Each account-number line in a file is followed by this many record lines. Only the offsets
    ''' below are read; the lines in between are ignored.
    ''' </summary>
    Private Const _stammdatenRecordSize As Integer = 10
    Private Const _schuldnerIndex As Integer = 0
    Private Const _glaeubigerIndex As Integer = 1
    Private Const _pkaSchuldnerIndex As Integer = 8
    Private Const _pkaGlaeubigerIndex As Integer = 9


    Private ReadOnly Property Speicherort As ZvTypes.ZvDatenSpeicherOrtEnum
    Private ReadOnly Property PoolPath As String


    ''' <summary>
    ''' Lazy defers the LibFactory.GetLogger call until the first log message, which is the Debug
    ''' call in the constructor.
    ''' </summary>
    Private ReadOnly _logger As New Lazy(Of log4net.ILog)(Function() LibFactory.GetLogger())
    Private ReadOnly Property Logger As log4net.ILog
        Get
            Return _logger.Value
        End Get
    End Property


    ''' <summary>
    ''' When poolPath is Nothing, the pool path of the running RARuntime place is used instead. All
    ''' file searches combine their subdirectory with PoolPath.
    ''' </summary>
    Public Sub New(speicherort As ZvTypes.ZvDatenSpeicherOrtEnum, Optional poolPath As String = Nothing)
        MyBase.New()
        Logger.Debug("Init FokoInfoProviderFile")
        _Speicherort = speicherort
        _PoolPath = If(poolPath, RARuntime.Instance.RAPlatz.sPoolPath)
    End Sub

    ''' <summary>
    ''' Delegates to ZvAktennummernFinder for the configured Speicherort. Any exception is logged
    ''' and turned into a Failure carrying a fixed German message instead of being rethrown.
    ''' </summary>
    Public Function GetAllZvAktennummern() As ILoadResult(Of IEnumerable(Of ZvAktennummer)) Implements IFokoInfoProvider.GetAllZvAktennummern
        Try
            Return LoadResult.Success(ZvAktennummernFinder.GetAllZvAktennummern(Speicherort))
        Catch ex As Exception

            Dim msg = "Fehler bei der Bestimmung aller Forderungskonten."
            Logger.Error(msg, ex)
            Return LoadResult.Failure(Of IEnumerable(Of ZvAktennummer))(msg)

        End Try
    End Function

    ''' <summary>
    ''' Only the file listing is checked here. SelectMany is lazy, so each file is read only when
    ''' the caller enumerates the result, and read errors surface at that point.
    ''' </summary>
    Public Function GetAllFokoBeteiligte() As IBulkLoadResult(Of ZvAktennummer, IEnumerable(Of Integer)) Implements IFokoInfoProvider.GetAllFokoBeteiligte
        Dim allFiles = GetAllZFiles()
        Return If(allFiles.Good,
               BulkLoadResult.Success(allFiles.Loaded.SelectMany(Function(file) GetFokoBeteiligteFomFile(file))),
               BulkLoadResult.Failure(Of ZvAktennummer, IEnumerable(Of Integer))(allFiles.Message))
    End Function

    ''' <summary>
    ''' Returns one pair per account-number line found. Each pair carries either the address numbers
    ''' from the following record or a Failure naming the first unparsable number.
    ''' </summary>
    Private Function GetFokoBeteiligteFomFile(fullPath As String) As IEnumerable(Of IPair(Of ZvAktennummer, ILoadResult(Of IEnumerable(Of Integer))))
        Dim returnList = New List(Of IPair(Of ZvAktennummer, ILoadResult(Of IEnumerable(Of Integer))))
        ' The Unterkonto number comes from the file name, not the file contents, so every account
        ' found in "12z-3" gets "3" and every account in "12z" gets "".
        Dim uknr As String = _fileNameRegex.Match(System.IO.Path.GetFileName(fullPath)).Groups("uknr").ToString()
        uknr = If(Not String.IsNullOrWhiteSpace(uknr), uknr, "")

        Dim allLines() As String = Nothing
        Try
            ' Only CRLF separates lines here. The Catch rethrows unchanged, so a read error
            ' propagates to the enumerating caller.
            allLines = System.IO.File.ReadAllText(fullPath).Split({vbNewLine}, StringSplitOptions.None)
        Catch ex As Exception
            Throw
        End Try
        ' Lines that are not account numbers are skipped one by one until a header matches.
        For i = 0 To allLines.Length - 1
            Dim match = _zvNumberRegex.Match(allLines(i))
            If Not match.Success Then Continue For

            Dim zvAktennummer = GetZvAktennummerFromMatch(match, uknr)
            Dim beteiligte = GetBeteiligteFromStammdatenRecord(GetSubArray(allLines, i + 1, _stammdatenRecordSize))

            returnList.Add(Pair.Get(Of ZvAktennummer, ILoadResult(Of IEnumerable(Of Integer)))(zvAktennummer, beteiligte))

            i += _stammdatenRecordSize
        Next
        Return returnList
    End Function

    ''' <summary>
    ''' Copies a slice of source into a new array of the given length, starting at startIndex.
    ''' </summary>
    Private Shared Function GetSubArray(Of T)(source() As T, startIndex As Integer, length As Integer) As T()
        Dim running(length - 1) As T
        Array.Copy(source, startIndex, running, 0, _stammdatenRecordSize)
        Return running
    End Function

    ''' <summary>
    ''' Collects address numbers in a fixed order: Schuldner list, Gläubiger list, PKA-Schuldner,
    ''' PKA-Gläubiger. Duplicates are kept. A line that does not match its pattern contributes
    ''' nothing, so a record with no matching lines yields an empty Success.
    ''' </summary>
    Private Shared Function GetBeteiligteFromStammdatenRecord(stammdatenRecord() As String) As ILoadResult(Of IEnumerable(Of Integer))
        If stammdatenRecord.Length <> _stammdatenRecordSize Then
            Throw New ArgumentException($"{NameOf(stammdatenRecord)} has wrong size")
        End If

        Dim running As New List(Of Integer)
        Dim schuldner = _schuldnerRegex.Match(stammdatenRecord(_schuldnerIndex))
        If schuldner.Success Then
            ' "12,34" yields 12 and 34. A digit run too large for Integer fails TryParse and ends
            ' the whole record as a Failure.
            For Each match As Match In Regex.Matches(schuldner.Groups("numbers").Value, "\d+")
                Dim adressnummer As Integer
                If Integer.TryParse(match.Value, adressnummer) Then
                    running.Add(adressnummer)
                Else
                    Return LoadResult.Failure(Of IEnumerable(Of Integer))($"Ungültige Adressnummer: {match.Value}")
                End If
            Next

        End If

        ' The whole line must be digits and commas, so "5,6" yields 5 and 6, while "5,6*" yields
        ' nothing here.
        Dim glaeubiger = _glaeubgerRegex.Match(stammdatenRecord(_glaeubigerIndex))
        If glaeubiger.Success Then
            For Each match As Match In Regex.Matches(glaeubiger.Value, "\d+")
                Dim adressnummer As Integer
                If Integer.TryParse(match.Value, adressnummer) Then
                    running.Add(adressnummer)
                Else
                    Return LoadResult.Failure(Of IEnumerable(Of Integer))($"Ungültige Adressnummer: {match.Value}")
                End If
            Next
        End If

        ' Rows 8 and 9 share one pattern, and each contributes at most one number.
        Dim pkaSchuldner = _pkaRegex.Match(stammdatenRecord(_pkaSchuldnerIndex))
        If pkaSchuldner.Success Then

            Dim asInt As Integer
            If Integer.TryParse(pkaSchuldner.Groups("number").Value, asInt) Then
                running.Add(asInt)
            Else
                Return LoadResult.Failure(Of IEnumerable(Of Integer))($"Ungültige Adressnummer: {pkaSchuldner.Groups("number").Value}")
            End If

        End If

        Dim pkaGlaeubiger = _pkaRegex.Match(stammdatenRecord(_pkaGlaeubigerIndex))
        If pkaGlaeubiger.Success Then
            Dim asInt As Integer
            If Integer.TryParse(pkaGlaeubiger.Groups("number").Value, asInt) Then
                running.Add(asInt)
            Else

                Return LoadResult.Failure(Of IEnumerable(Of Integer))($"Ungültige Adressnummer: {pkaGlaeubiger.Groups("number").Value}")
            End If
        End If

        ' Reached only when every matched number parsed.
        Return LoadResult.Success(running)

    End Function

    ''' <summary>
    ''' Unlike GetFokoBeteiligteFomFile, ReadAllLines splits on CR, LF or CRLF, and the record lines
    ''' after each header are also tested against _zvNumberRegex.
    ''' </summary>
    Private Function GetAllZvAktennummernFromFile(fullPath As String) As IEnumerable(Of ZvAktennummer)
        Dim uknr As String = _fileNameRegex.Match(System.IO.Path.GetFileName(fullPath)).Groups("uknr").ToString()
        uknr = If(Not String.IsNullOrWhiteSpace(uknr), uknr, "")

        Try
            Dim allLines = System.IO.File.ReadAllLines(fullPath)
            ' Distinct relies on ZvAktennummer's equality, and the query runs only when the result
            ' is enumerated.
            Return allLines.Select(Function(l) _zvNumberRegex.Match(l)).Where(Function(m) m.Success).Select(Function(match) GetZvAktennummerFromMatch(match, uknr)).Distinct()
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Integer.Parse throws if running or year has more digits than an Integer can hold. The regex
    ''' already guarantees digits only.
    ''' </summary>
    Private Shared Function GetZvAktennummerFromMatch(numberMatch As Match, unterkontoString As String) As ZvAktennummer
        Dim running As Integer = Integer.Parse(numberMatch.Groups("running").ToString())
        Dim year As Integer = Integer.Parse(numberMatch.Groups("year").ToString())
        Dim unternummer As Integer = If(String.IsNullOrWhiteSpace(numberMatch.Groups("unternummer").ToString()), 0, Integer.Parse(numberMatch.Groups("unternummer").ToString()))
        Return New ZvAktennummer(running, year, unternummer, unterkontoString)
    End Function

    ''' <summary>
    ''' Speicherort values other than ZVT and ZVTneu throw InvalidOperationException instead of
    ''' returning a Failure.
    ''' </summary>
    Private Function GetAllZFiles() As ILoadResult(Of IEnumerable(Of String))
        Select Case Speicherort
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVT
                Return GetAllZFilesZvt()
            Case ZvTypes.ZvDatenSpeicherOrtEnum.ZVTneu
                Return GetAllZFilesZvtNeu()
            Case Else
                Throw New InvalidOperationException($"Cannot dertermine Files for Speicherort={Speicherort}")
        End Select
    End Function


    Private Function GetAllZFilesZvtNeu() As ILoadResult(Of IEnumerable(Of String))
        Try
            ' The "??" filter plus the regex keep only two-digit subfolders of pool\zvtneu. The
            ' files from all of them are concatenated lazily.
            Return LoadResult.Success(System.IO.Directory.EnumerateDirectories(System.IO.Path.Combine(PoolPath, "zvtneu"), "??", System.IO.SearchOption.TopDirectoryOnly).Where(Function(p) _zvtneuDirectoryRegex.IsMatch(p)).SelectMany(Function(p) GetAllZFilesFromDirectory(p)))
        Catch ex As Exception
            Logger.Error("Error getting zvtne files", ex)
            Return LoadResult.Failure(Of IEnumerable(Of String))($"Fehler bei der Bestimmung der ZV-Daten")
        End Try
    End Function

    Private Function GetAllZFilesZvt() As ILoadResult(Of IEnumerable(Of String))
        Try
            Return LoadResult.Success(GetAllZFilesFromDirectory(System.IO.Path.Combine(PoolPath, "zvt")))
        Catch ex As Exception
            Logger.Error("Error getting zvtne files", ex)
            Return LoadResult.Failure(Of IEnumerable(Of String))($"Fehler bei der Bestimmung der ZV-Daten")
        End Try
    End Function

    Private Shared Function GetAllZFilesFromDirectory(dirToSearch As String) As IEnumerable(Of String)
        ' The wildcard pre-filters by name shape, and _fileNameRegex then decides exactly which
        ' names count.
        Return System.IO.Directory.EnumerateFiles(dirToSearch, "??z???").Where(Function(fullPath) _fileNameRegex.IsMatch(System.IO.Path.GetFileName(fullPath)))
    End Function

    ''' <summary>
    ''' With the error flag set to True, any call that binds to this overload fails to compile.
    ''' Strings that ParseSave returns Nothing for are dropped before the Aktennummer overload runs.
    ''' </summary>
    <Obsolete("Überladung mit Aktennummer-Klasse verwenden", True)>
    Public Function GetFokoSaldo(aktennummernAsString As IEnumerable(Of String)) As IBulkLoadResult(Of ZvAktennummer, Decimal) Implements IFokoInfoProvider.GetFokoSaldo
        Return GetFokoSaldo(aktennummernAsString.Select(Function(a) Akten.Aktennummer.ParseSave(a)).Where(Function(a) a IsNot Nothing).ToArray())
    End Function

    ''' <summary>
    ''' For each Aktennummer, the main account and then every Unterkonto are loaded and recalculated
    ''' as of today, and Summe.Gesamtforderung becomes the balance. The entries stay in input order,
    ''' with each main account before its Unterkonten.
    ''' </summary>
    Public Function GetFokoSaldo(aktennummernAsString As IEnumerable(Of Akten.Aktennummer)) As IBulkLoadResult(Of ZvAktennummer, Decimal) Implements IFokoInfoProvider.GetFokoSaldo
        Try

            Dim returnList As New List(Of IPair(Of ZvAktennummer, ILoadResult(Of Decimal)))
            Dim _fokoManager As IFokoManagerIO = LibFactory.GetFokoManagerIO(Speicherort)
            For Each aktennummer As Akten.Aktennummer In aktennummernAsString

                Dim zvAktennumber = New ZvAktennummer(aktennummer)

                Dim forderungskonto As Forderungskonto = Nothing
                Dim msg As String = ""

                ' A missing main account adds no entry, but its Unterkonten are still queried
                ' below.
                If _fokoManager.Exists(zvAktennumber) Then
                    ' hauptkonto laden
                    If _fokoManager.Load(zvAktennumber, forderungskonto, 2, msg) Then
                        ' If Recalc returns False, the main account adds no entry, whereas a
                        ' failed Load adds a Failure carrying msg.
                        If forderungskonto.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, Date.Today, msg, Nothing) Then
                            returnList.Add(
                            Pair.Get(Of ZvAktennummer, ILoadResult(Of Decimal))(zvAktennumber,
                                                                            LoadResult.Success(Of Decimal)(CDec(forderungskonto.Summe.Gesamtforderung))))
                        End If
                    Else
                        ' hauptkonto nicht gefunden ... unterkonten werden nicht getestet
                        returnList.Add(
                        Pair.Get(Of ZvAktennummer, ILoadResult(Of Decimal))(zvAktennumber,
                                                                        LoadResult.Failure(Of Decimal)(msg)))

                    End If
                End If

                ' und nun unterkonten
                Dim uklist = _fokoManager.GetUnterkonten(zvAktennumber)
                ' Unterkonten are looked up even when the main account does not exist or failed to
                ' load.
                For Each uknr_ As String In uklist

                    Dim uverzvaktennumber As New ZvAktennummer(zvAktennumber.Aktennummer, uknr_)

                    Dim uforderungskonto As Forderungskonto = Nothing
                    ' For Unterkonten the handling is the reverse of the main account: a failed
                    ' Load adds nothing, while a failed Recalc adds a Failure.
                    If _fokoManager.Load(uverzvaktennumber, uforderungskonto, 2, msg) Then
                        If uforderungskonto.Recalc(ZvTypes.FokoStatusEnum.FokoSaldenliste, Date.Today, msg, Nothing) Then
                            returnList.Add(
                            Pair.Get(Of ZvAktennummer, ILoadResult(Of Decimal))(uverzvaktennumber,
                                                                            LoadResult.Success(Of Decimal)(CDec(uforderungskonto.Summe.Gesamtforderung))))
                        Else
                            returnList.Add(
                            Pair.Get(Of ZvAktennummer, ILoadResult(Of Decimal))(uverzvaktennumber,
                                                                            LoadResult.Failure(Of Decimal)(msg)))
                        End If
                    End If
                Next
            Next

            Return BulkLoadResult.Success(Of ZvAktennummer, Decimal)(returnList)

        Catch ex As Exception
            Dim msg = "Fehler bei der Bestimmer der Fokosalden."
            Logger.Error(msg, ex)
            Return BulkLoadResult.Failure(Of ZvAktennummer, Decimal)(msg)

        End Try
    End Function

    ''' <summary>
    ''' Returns accounts with no bookings at all, and accounts whose last booking after
    ''' recalculation up to dateTo lies before dateFrom. Accounts that fail to load or recalculate
    ''' are silently omitted.
    ''' </summary>
    Public Function GetFokosWithoutAction(dateFrom? As Date, dateTo? As Date) As ILoadResult(Of IEnumerable(Of ZvAktennummer)) Implements IFokoInfoProvider.GetFokosWithoutAction

        Dim allZvAktennummern = GetAllZvAktennummern()
        If Not allZvAktennummern.Good Then Return LoadResult.Failure(Of IEnumerable(Of ZvAktennummer))(allZvAktennummern.Message)

        Dim returnList = New List(Of ZvAktennummer)

        Dim fokoManager As IFokoManagerIO = LibFactory.GetFokoManagerIO(Speicherort)
        Dim msg = ""

        ' dateTo defaults to today, and both bounds are truncated to midnight.
        Dim dateToToUse = If(dateTo, Date.Today).Date
        Dim dateFromToUse = If(dateFrom, Date.MinValue.AddDays(1)).Date

        With returnList

            For Each zvAktennumer In allZvAktennummern.Loaded

                Dim forderungskonto As Forderungskonto = Nothing
                If fokoManager.Load(zvAktennumer, forderungskonto, 2, msg) Then

                    ' Accounts without bookings are included without recalculating.
                    If forderungskonto.Buchungen.Count = 0 Then
                        .Add(zvAktennumer)
                    ElseIf forderungskonto.Recalc(Core.ZvTypes.FokoStatusEnum.FokoSaldenliste, dateToToUse, msg, Nothing) Then

                        Dim letzeBuchungsdatum = forderungskonto.LetztesBuchungsdatum

                        ' The comparison uses the Nullable dateFrom. When it is Nothing, the
                        ' lifted comparison yields Nothing, which If treats as False, so only
                        ' accounts without bookings are returned.
                        If letzeBuchungsdatum < dateFrom Then .Add(zvAktennumer)

                    End If
                End If
            Next

        End With

        Return LoadResult.Success(returnList)
    End Function

End Class
End Namespace
