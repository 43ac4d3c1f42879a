/*
 * Removes the link between given addresses and their case files. It gathers the distinct,
 * non-blank case file numbers from all AddressInfos and loads each file. It then collects the
 * Betreff numbers of participants whose address number matches, removes those participants and
 * saves each file. After each save it refreshes the address relations and notifies the collision
 * server, and at the end it deletes the collected Betreffs. Failures for a single file, address or
 * Betreff are logged and skipped. The result counts only the case files that were saved without an
 * exception.
 */
using galvolin.common.ramain;
using galvolin.common.routine;
using galvolin.stm;
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using System.Reflection;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    /// <summary>
    /// Entfernt den Aktenbezug von ausgewählten Adressen.
    /// Die Implementierung muss über MEF1 exportierbar und als dynamisches Assembly ins Programmunterverzeichnis "Ersetzung" gelegt werden, um als Ersetzung vom center und vom Hauptprogramm genutzt zu werden.
    /// </summary>
    [Export(typeof(IAddressRelationsRemover))]
    public class AddressRelationsFromCaseFileRemover : IAddressRelationsRemover
    {
        /// <summary>
        /// Rahmen für Entfernung von Aktibezügen der Adressen.
        /// Entfernung gestartet von center in Neuanlage und Änderung von Adressen, wenn l_akt_adr oder gegebenenfalls anderen Adresszuordnungstabellen gelöscht wurden.
        /// </summary>
        /// <param name="param"></param>
        /// <returns></returns>
        public RemoveAddressRelationsResult RemoveAddressRelations(RemoveAddressRelationsParams param)
        {
            // Any exception that escapes the per-item handlers ends up in the outer catch, where
            // it is logged and rethrown unchanged.
            try
            {
                if (param == null)
                {
                    throw new ArgumentNullException(nameof(param));
                }

                // The count starts at zero and is raised once for each case file that goes through
                // the loop without an exception.
                var res = new RemoveAddressRelationsResult(0);

                // When AddressInfos is null, the method returns a count of 0 and touches no case
                // file.
                if (param.AddressInfos == null)
                {
                    return res;
                }

                // catch exceptions handled in IAddressService callers
                var caseFileRoutines = new clsAktenroutinen();

                // Null AddressInfo entries and null arrays contribute nothing. For example,
                // ["100","200"], null and ["200"," "] give "100" and "200", and the blank " " is
                // dropped.
                var caseFileNrs = param.AddressInfos.SelectMany(x => x?.RelatedCaseFileNrs ?? Enumerable.Empty<string>())
                    .Distinct()
                    .Where(x => !string.IsNullOrWhiteSpace(x))
                    .ToList();

                // Files that fail to load or have a blank sAktennummer are dropped, so this list
                // can be shorter than caseFileNrs.
                var caseFiles = TryGetCaseFiles(caseFileRoutines, caseFileNrs);

                // Must run before RemoveBeteiligteFromCaseFiles, because it reads the Betreff
                // numbers from the participant lists that the next step removes.
                var betreffNrsToDelete = TryGetBetreffNrsToDelete(param.AddressInfos, caseFiles);

                // Changes only the loaded clsAkte objects in memory; PutAkte in the loop below
                // writes them to the database.
                RemoveBeteiligteFromCaseFiles(param.AddressInfos, caseFiles);

                var AdrInAkte = new AdrInAkte(); //Funktionen gefunden in Stmsnapshot von clsAkte.cs

                for (int i = 0; i < caseFiles.Count; i++)
                {
                    try
                    {
                        var caseFile = caseFiles[i];
                        var aktennummer = caseFile.sAktennummer;
                        var dbRes = caseFileRoutines.PutAkte(ref aktennummer, caseFile); // NICHT aktennummer verwenden - hat Leerzeichen dran!
                        // A nonzero return code throws into the catch below, so this file is not
                        // counted and its follow-up steps are skipped.
                        if (dbRes != 0)
                        {
                            throw new Exception(string.Format("Fehler {0} beim Speichern der Adresse", dbRes));
                        }

                        // AdrInAkte Methoden abhängig von l_akt_adr
                        try { AdrInAkte.Insert_Relation_AkteAdr(caseFile); } catch (Exception ex) { LogEx(ex); }

                        // Adressenkollision durchlaufen lassen (Caching schneller)
                        try { KolliServerFac.Instance.NotifyCaseFileHasChanged(aktennummer); } catch (Exception ex) { LogEx(ex); }

                        // nur zählen wenn ohne exception durchgelaufen
                        res.ChangedDatasetsCount = res.ChangedDatasetsCount + 1;
                    }
                    catch (Exception ex)
                    {
                        // Logs the error and continues with the next file, so one failing file
                        // stops neither the other files nor the Betreff deletion.
                        LogEx(ex, "Fehler beim Vorgang zu Akte: " + caseFiles[i]?.sAktennummer);
                    }
                }

                // Uses the list gathered before the saves, whatever their outcome.
                DeleteBetreffs(betreffNrsToDelete, caseFileRoutines);

                return res;
            }
            catch (Exception ex1)
            {
                LogEx(ex1);
                throw;
            }
        }

        /// <summary>
        /// Loads each number separately; a load exception is logged and mapped to null, and the
        /// filter then removes it.
        /// </summary>
        private List<clsAkte> TryGetCaseFiles(clsAktenroutinen caseFileRoutines, IEnumerable<string> caseFileNrs)
        {
            return 
                caseFileNrs
                    .Select(caseFileNr =>
                    {
                        // The combined flag value asks for both load parts in one getakte_net
                        // call.
                        var loadMode = clsAktenroutinen.raEnumlleseart.LADE_STAMM | clsAktenroutinen.raEnumlleseart.ADRESSEN;

                        try
                        {
                            return caseFileRoutines.getakte_net(caseFileNr, loadMode);
                        }
                        catch (Exception ex)
                        {
                            LogEx(ex);
                            return null;
                        }
                    })
                    .Where(x => x != null && !string.IsNullOrWhiteSpace(x.sAktennummer))
                    .ToList();
        }

        /// <summary>
        /// Betreffs werden nicht mit removeall gelöscht wegen gewünschten nachfolgenden Betreffs.
        /// </summary>
        /// <param name="addressInfos"></param>
        /// <param name="caseFiles"></param>
        private void RemoveBeteiligteFromCaseFiles(IEnumerable<AddressInfo> addressInfos, List<clsAkte> caseFiles)
        {
            // Only addresses with at least one related case file are handled; null entries are
            // skipped through the null-conditional access.
            foreach(var addressInfo in addressInfos.Where(x => x?.RelatedCaseFileNrs?.Length > 0))
            {
                try
                {
                    // Address numbers that are not numeric are skipped without a log entry; for
                    // example, "A12" removes nothing.
                    if (!string.IsNullOrEmpty(addressInfo.AddressNr) && int.TryParse(addressInfo.AddressNr, out int addressNr))
                    {
                        // Matching uses exact string equality on sAktennummer.
                        var caseFilesMatchingAddressNr = caseFiles
                            .Where(x => addressInfo.RelatedCaseFileNrs.Contains(x.sAktennummer))
                            .ToList();

                        RemoveAktenbeteiligteWithSpecificAdrNrFromCaseFiles(addressNr, caseFilesMatchingAddressNr);
                    }
                }
                catch (Exception ex)
                {
                    LogEx(ex);
                }
            }
        }

        /// <summary>
        /// Deletes the Betreffs in the given order, which is ascending when they come from
        /// TryGetBetreffNrsToDelete, and a failed deletion does not stop the rest.
        /// </summary>
        private void DeleteBetreffs(IEnumerable<int> betreffNrsToDelete, clsAktenroutinen caseFileRoutines)
        {
            foreach (int betreffNr in betreffNrsToDelete)
            {
                try
                {
                    caseFileRoutines.Betreff_löschen(betreffNr);
                }
                catch(Exception ex)
                {
                    LogEx(ex);
                }
            }
        }

        /// <summary>
        /// If an exception occurs, it is logged, and the numbers gathered so far are returned
        /// without deduplication or sorting.
        /// </summary>
        private IEnumerable<int> TryGetBetreffNrsToDelete(IEnumerable<AddressInfo> addressInfos, IEnumerable<clsAkte> caseFiles)
        {
            var betreffNrsToDelete = new List<int>();

            try
            {
                foreach (var addressInfo in addressInfos)
                {
                    // TryParse returns false for a null AddressNr, so such entries are skipped. A
                    // null addressInfo is not filtered out here; it ends the whole collection
                    // through the catch.
                    if (int.TryParse(addressInfo.AddressNr, out int adrNr) && addressInfo.RelatedCaseFileNrs != null && addressInfo.RelatedCaseFileNrs.Length > 0)
                    {
                        // Example for address 42: participants (42,"7"), (42,""), (13,"9") and
                        // (42,"x") yield [7]. The empty value is filtered out, "x" fails to parse,
                        // and 13 does not match.
                        var relatedBetreffNrsOfAddress = caseFiles
                            .Where(x => addressInfo.RelatedCaseFileNrs.Contains(x.sAktennummer))
                            .SelectMany(x => x.colAktenbeteiligte?.Where(z => z.lAdressnummer == adrNr) ?? Enumerable.Empty<clsAktenbeteiligter>())
                            .Where(y=> !string.IsNullOrEmpty(y.sBetreffnummer))
                            .Select(y => y.sBetreffnummer)
                            .SelectWhereIntTryParse()
                            .ToList();

                        if (relatedBetreffNrsOfAddress.Count > 0)
                        {
                            betreffNrsToDelete.AddRange(relatedBetreffNrsOfAddress);
                        }
                    }
                }

                // Removes duplicates across addresses and sorts ascending, so [9,3,9] becomes
                // [3,9].
                betreffNrsToDelete = betreffNrsToDelete
                    .Distinct()
                    .OrderBy(x=>x)
                    .ToList();
            }
            catch(Exception ex)
            {
                LogEx(ex);
            }

            return betreffNrsToDelete;
        }

        /// <summary>
        /// A null or empty list returns at once; errors are logged separately for each file.
        /// </summary>
        private void RemoveAktenbeteiligteWithSpecificAdrNrFromCaseFiles(int addressNr, IList<clsAkte> caseFiles)
        {
            if (caseFiles == null || caseFiles.Count <= 0)
                return;            

            foreach(var caseFile in caseFiles)
            {
                try
                {
                    // Removes every participant with this address number, including those without
                    // a Betreff.
                    caseFile?.colAktenbeteiligte?.RemoveAll(x => x?.lAdressnummer == addressNr);
                }
                catch(Exception ex)
                {
                    LogEx(ex, $"Fehler beim Entfernen des Aktenbezugs der Adresse {addressNr} zur Akte: {caseFile?.sAktennummer}");
                }
            }
        }

        /// <summary>
        /// Errors raised while logging are swallowed, so a logging failure never replaces the
        /// exception that is being reported.
        /// </summary>
        private void LogEx(Exception ex, string msg = "")
        {
            try { galvolin.common.logging.LogFacade.Error(msg, ex); } catch { }
        }

        /// <summary>
        /// Schreibt eine Info-Meldung ins Log.
        /// </summary>
        /// <param name="msg"></param>
        private void Log(string msg)
        {
            try { galvolin.common.logging.LogFacade.Info(msg); } catch { }
        }

    }
}
