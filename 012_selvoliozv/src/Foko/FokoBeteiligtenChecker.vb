' Finds which candidate address numbers occur as a participant in no Foko. The public function
' checks its input, gets a Foko IO manager from LibFactory, loads all Fokos in one call and
' gathers the participant numbers of every successfully loaded Foko into a set through
' GetAllBeteiligte. Candidates outside that set are returned. An overall load failure raises
' IOException, while single Fokos that fail to load are only reported and skipped.
Imports System.IO
Imports System.Threading
Imports log4net
Imports selvolio.zv.Business
Imports selvolio.zv.Core
Imports selvolio.zv.Exceptions
Imports selvolio.zv.Interfaces


Namespace Foko

    Public Module FokoBeteiligtenChecker

        ''' <summary>
        ''' Check's which adressnumbers of the candidates are not used in any Foko and returns them.
        ''' </summary>
        ''' <param name="candidates">Adressnumbers which should be checked</param>
        ''' <exception cref="IOException"></exception>
        ''' <exception cref="ArgumentNullException"></exception>
        ''' <returns>Adressnumbers which are not used in any Foko</returns>
        Public Function GetAddressnumbersNotInAnyFoko(candidates As IEnumerable(Of Integer)) As IEnumerable(Of Integer)
            If candidates Is Nothing Then
                Throw New ArgumentNullException(NameOf(candidates))
            End If


            ' Returning early means no IO manager is created and nothing is loaded or logged.
            ' Candidates is enumerated again by Any, Intersect and Except, so a lazy sequence is
            ' evaluated several times.
            If Not candidates.Any() Then
                Return Enumerable.Empty(Of Integer)()
            Else
                Dim logger As ILog = LibFactory.GetLogger()


                Dim ioManager As IFokoManagerIO

                ' Only InitIoManagerException is logged and wrapped as IOException; any other
                ' exception from the factory propagates unchanged.
                Try
                    ioManager = LibFactory.GetFokoManagerIO(ZvTypes.ZvDatenSpeicherOrtEnum.Standard)
                Catch e As InitIoManagerException

                    logger.Error(e)
                    Throw New IOException("Cannot initialize FokoManager", e)
                End Try

                ' Lade alle Fokos auf einmal....

                logger.Debug("Load all Fokos")
                Dim result = ioManager.LoadAll(CancellationToken.None)

                ' A bad overall result throws before any participants are collected, so the caller
                ' never gets a partial answer in that case.
                If Not result.OverallResult.Good Then
                    Dim message = $"Could not load any Foko: {result.OverallResult.Message}"
                    logger.Error(message)
                    Throw New IOException(message)
                End If

                ' Fokos with a bad result are filtered out below, so a candidate that appears only
                ' in such a Foko ends up in the returned list.
                If result.FokoIOResults.Any(Function(result1) Not result1.Result.Good) Then
                    logger.Warn("The following Fokos could not be loaded:")
                    Dim failedFokos = result.FokoIOResults.Where(Function(result1) Not result1.Result.Good).Select(Function(result1) $"{result1.ZvAktennummer.AsAnzeige} ({result1.Result.Message})")
                    Dim failedFoko = String.Join("; ", failedFokos)
                End If


                ' The set removes duplicates, because GetAllBeteiligte may return the same number
                ' several times, for example a creditor who is also the PKA's represented address.
                Dim addressnumbersInFokoFk As New HashSet(Of Integer)

                ' Nun die Beteiligten aller Fokos einsammeln....

                For Each foko As Forderungskonto In result.FokoIOResults.Where(Function(result1) result1.Result.Good).Select(Function(result1) result1.Foko)
                    For Each number In GetAllBeteiligte(foko)
                        addressnumbersInFokoFk.Add(number)
                    Next
                Next

                ' Intersect and Except both yield distinct values, so candidates {5, 5, 7} with 7
                ' in a Foko log "7" and return [5]. The result is copied into a List, so callers
                ' do not rerun the query.
                Dim deleted As IEnumerable(Of Integer) = candidates.Intersect(addressnumbersInFokoFk)
                logger.Info($"Following candidates were removed: {String.Join(", ", deleted.Select(Function(number) number.ToString()))}")


                ' Alle, die NICHT in einer Foko auftauchen...
                Return New List(Of Integer)(candidates.Except(addressnumbersInFokoFk))
            End If


        End Function

        ''' <summary>
        ''' Collects the address numbers of all creditors and debtors, plus each PKA's represented
        ''' address. Entries may repeat.
        ''' </summary>
        Private Function GetAllBeteiligte(foko As Forderungskonto) As IEnumerable(Of Integer)

            Dim list As New List(Of Integer)

            list.AddRange(foko.Stammdaten.Gläubiger.Select(Function(bet) bet.Adressnummer))
            list.AddRange(foko.Stammdaten.Schuldner.Select(Function(bet) bet.Adressnummer))

            If foko.Stammdaten.PkaGläubiger IsNot Nothing Then

                list.Add(foko.Stammdaten.PkaGläubiger.VertrittAdressnummer)

                ' Because the null-conditional call makes StartsWith Nothing when Bezeichnung is
                ' Nothing, VB treats it as False here.
                If foko.Stammdaten.PkaGläubiger.Bezeichnung?.StartsWith("*") Then

                    ' Für die benutzten PKAs belasse der Einfachheit halber die 4stellige id im bezeichnungsfeld

                    Dim number = 0
                    ' Substring(1) drops the leading "*", so "*1234" adds 1234, while "*abc" or a
                    ' lone "*" fails TryParse and adds nothing.
                    If Integer.TryParse(foko.Stammdaten.PkaGläubiger.Bezeichnung.Substring(1), number) Then
                        list.Add(number)
                    End If
                End If
            End If

            If foko.Stammdaten.PkaSchuldner IsNot Nothing Then

                list.Add(foko.Stammdaten.PkaSchuldner.VertrittAdressnummer)

                If foko.Stammdaten.PkaSchuldner.Bezeichnung?.StartsWith("*") Then

                    ' Für die benutzten PKAs belasse der Einfachheit halber die 4stellige id im bezeichnungsfeld

                    Dim number = 0
                    ' Applies the same "*" parsing to the debtor's PKA as is applied to the
                    ' creditor's PKA above.
                    If Integer.TryParse(foko.Stammdaten.PkaSchuldner.Bezeichnung.Substring(1), number) Then
                        list.Add(number)
                    End If
                End If
            End If

            Return list

        End Function

    End Module
End Namespace
