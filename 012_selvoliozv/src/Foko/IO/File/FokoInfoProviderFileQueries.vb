' Answers which accounts belong together by party or by text, either from the full party map that
' GetAllFokoBeteiligte() returns or by scanning the Z files line by line. When the map fails to
' load, the bulk query returns the failed result itself and the other query turns its message into
' a failure. The text search reads each file from the top, treats every line that the
' account-number pattern matches as the start of that account's records, and counts the lines
' after it as that account's.
Imports selvolio.zv.Akten
Imports Selvolio.ZV.Core

Namespace Foko.IO.File
    ''' <summary>
    ''' Queries over the parties of the accounts in the Z files.
    ''' </summary>
    Partial Friend Class FokoInfoProviderFile

        Public Function GetAllFokoBeteiligte(fokos As IEnumerable(Of ZvAktennummer)) As IBulkLoadResult(Of ZvAktennummer, IEnumerable(Of Integer)) Implements IFokoInfoProvider.GetAllFokoBeteiligte
            ' A HashSet gives fast key lookups and collapses duplicate account numbers in the
            ' request. Requested accounts missing from the map simply do not appear in the result.
            Dim wanted = New HashSet(Of ZvAktennummer)(fokos)
            Dim all = GetAllFokoBeteiligte()
            If Not all.Good Then Return all
            ' Where is lazy, so the filter runs only when the caller enumerates the result, and it
            ' reads wanted and the loaded map at that time.
            Return BulkLoadResult.Success(all.Loaded.Where(Function(p) wanted.Contains(p.Key)))
        End Function

        ''' <summary>
        ''' The accounts of the same case (main account and sub-accounts) in which the address is a party.
        ''' </summary>
        Public Function GetFokosWithAddress(zvAktennummer As ZvAktennummer, adressnummer As Integer) As ILoadResult(Of IEnumerable(Of ZvAktennummer)) Implements IFokoInfoProvider.GetFokosWithAddress
            Dim all = GetAllFokoBeteiligte()
            If Not all.Good Then Return LoadResult.Failure(Of IEnumerable(Of ZvAktennummer))(all.Message)
            ' An account matches when it has the same case number as the given account, its own
            ' party list loaded, and that list contains the address. An account whose party list
            ' failed is skipped instead of failing the whole query. ToList fixes the result at
            ' call time.
            Return LoadResult.Success(all.Loaded.
                Where(Function(p) p.Key.Aktennummer = zvAktennummer.Aktennummer AndAlso p.Value.Good AndAlso p.Value.Loaded.Contains(adressnummer)).
                Select(Function(p) p.Key).ToList().AsEnumerable())
        End Function

        ''' <summary>
        ''' The accounts of the same case whose records contain the text (case-insensitive).
        ''' </summary>
        Public Function GetFokosContainingSearchstring(zvAktennummer As ZvAktennummer, search As String) As ILoadResult(Of IEnumerable(Of ZvAktennummer)) Implements IFokoInfoProvider.GetFokosContainingSearchstring
            Dim files = GetAllZFiles()
            If Not files.Good Then Return LoadResult.Failure(Of IEnumerable(Of ZvAktennummer))(files.Message)
            Dim result As New List(Of ZvAktennummer)
            For Each file As String In files.Loaded
                ' When the file name does not match, or has no uknr group, Groups("uknr") gives an
                ' empty value, so uknr becomes "".
                Dim uknr As String = _fileNameRegex.Match(System.IO.Path.GetFileName(file)).Groups("uknr").ToString()
                ' current starts empty in each file, so lines before the first account-number line
                ' are never searched.
                Dim current As ZvAktennummer = Nothing
                For Each line In System.IO.File.ReadLines(file)
                    Dim match = _zvNumberRegex.Match(line)
                    If match.Success Then
                        ' Each account-number line switches current. Because of the ElseIf, the
                        ' number line itself is never searched for the text.
                        current = GetZvAktennummerFromMatch(match, If(String.IsNullOrWhiteSpace(uknr), "", uknr))
                    ElseIf current IsNot Nothing AndAlso current.Aktennummer = zvAktennummer.Aktennummer AndAlso
                           line.IndexOf(search, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso Not result.Contains(current) Then
                        ' The Contains check adds each account at most once, in the order it first
                        ' matches across the files. An empty search string is found at index 0 of
                        ' every line, so every account of the case that has at least one line
                        ' after its number line matches.
                        result.Add(current)
                    End If
                Next
            Next
            Return LoadResult.Success(result.AsEnumerable())
        End Function
    End Class
End Namespace
