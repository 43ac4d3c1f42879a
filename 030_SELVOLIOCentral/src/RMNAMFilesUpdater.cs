/*
 * Regenerates the address and reference name-list files for a data path and pool, once per day
 * unless forced. The day of the last fully successful run is recorded in a per-pool settings file.
 * Every UpdateNAMFiles and UpdateNAMFilesAsync overload ends in UpdateNAMFiles(path, pool, force),
 * which checks FilesUpToDate and then runs UpdateNAMFilesInternal; the Async variants only move
 * that call onto the thread pool. StartUpdateAsync instead runs the parameterless overload on a
 * dedicated background thread, which CancelUpdateAsync aborts and WaitForUpdateAsync joins.
 * Progress goes out through three static events, raised with a null sender on whichever thread
 * runs the update.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using SELVOLIO.SA.Core;

namespace SELVOLIO.Central
{
    public static class RMNAMFilesUpdater
    {
        /// <summary>
        /// Cache of loaded settings keyed by pool path. Only non-null loads are stored, so a failed
        /// load is retried on every lookup.
        /// </summary>
        private static volatile Dictionary<string, RMNAMFilesUpdaterSettings> _settingsList = null;
        private static volatile bool _isUpdating = false;
        /// <summary>
        /// Holds only the thread started by StartUpdateAsync. Runs started through the other
        /// overloads are not tracked here and cannot be cancelled by CancelUpdateAsync.
        /// </summary>
        private static Thread _updateNAMFilesThread = null;

        static RMNAMFilesUpdater()
        {
            _settingsList = new Dictionary<string, RMNAMFilesUpdaterSettings>();
        }

        public static event EventHandler UpdateStarted;
        public static event EventHandler<RMNAMFilesUpdaterProgressEventArgs> UpdateProgress;
        public static event EventHandler UpdateStopped;

        private static void FireUpdateStarted()
        {
            UpdateStarted?.Invoke(null, new EventArgs());
        }

        private static void FireUpdateProgress(NAMFileUpdateType type, int current, int total)
        {
            UpdateProgress?.Invoke(null, new RMNAMFilesUpdaterProgressEventArgs(type, current, total));
        }

        private static void FireUpdateStopped()
        {
            UpdateStopped?.Invoke(null, new EventArgs());
        }

        public static bool IsUpdating => _isUpdating;

        public static bool FilesUpToDate(string rmDatPath, string poolShortcut)
        {
            var settings = GetSettings(rmDatPath, poolShortcut);

            // Compares only the date part with today: a run at 08:00 today counts as up to date,
            // one at 23:59 yesterday does not. With no settings, or the MinValue default, the
            // result is false, so an update runs.
            return settings != null ? settings.LastNAMFilesUpdateDate.Date == DateTime.Now.Date : false;
        }

        /// <summary>
        /// Wenn es noch keine Einstellungen gibt, so fährt diese Methode die Settings von der Platte nach.
        /// </summary>
        private static RMNAMFilesUpdaterSettings GetSettings(string rmDatPath, string poolShortcut)
        {
            var key = GetSettingsKey(rmDatPath, poolShortcut);
            var settings = (RMNAMFilesUpdaterSettings)null;

            if (!_settingsList.ContainsKey(key))
            {
                // On a cache miss the settings are read from disk. The result is returned even
                // when null but is cached only when non-null.
                settings = RMNAMFilesUpdaterSettings.Load(rmDatPath, poolShortcut);

                if (settings != null)
                {
                    _settingsList.Add(key, settings);
                }

                return settings;
            }
            else
            {
                return _settingsList[key];
            }
        }

        /// <summary>
        /// Ermittelt den Key für den Eintrag in der SettingsList
        /// anhand des RMDatPath + des PoolShortcuts
        /// </summary>
        private static string GetSettingsKey(string rmDatPath, string poolShortcut)
        {
            // The key is the pool path, so two argument pairs that resolve to the same pool path
            // share one cache entry.
            return RMHelper.GetPoolPath(rmDatPath, poolShortcut);
        }

        private static void SetLastNAMFilesUpdateDate(string rmDatPath, string poolShortcut, DateTime date)
        {
            var settings = GetSettings(rmDatPath, poolShortcut);

            // When no settings are available nothing is saved, so FilesUpToDate stays false and
            // the next non-forced call runs again.
            if (settings != null)
            {
                settings.LastNAMFilesUpdateDate = date;
                settings.Save(rmDatPath, poolShortcut);
            }
        }

        /// <summary>
        /// Declared async void, so callers cannot await the start or observe its exceptions. It
        /// first waits until a thread from an earlier call has been aborted, then starts a new one;
        /// start failures are only logged.
        /// </summary>
        public static async void StartUpdateAsync()
        {
            await CancelUpdateAsync();

            try
            {
                // The thread runs the parameterless UpdateNAMFiles, which uses the current data
                // path and pool without force. If today's run already succeeded, the thread
                // therefore does nothing.
                _updateNAMFilesThread = new Thread(new ThreadStart(UpdateNAMFiles));
                _updateNAMFilesThread.Name = "UpdateNAMFilesThread";
                _updateNAMFilesThread.IsBackground = true;
                _updateNAMFilesThread.Priority = ThreadPriority.Normal;
                _updateNAMFilesThread.Start();
            }
            catch (Exception ex)
            {
                Util.WriteLog(string.Format("ERROR (StartUpdateNAMFilesThread): {0}", ex));
            }
        }

        public static async Task CancelUpdateAsync()
        {
            // Returns at once when no thread was started or it has already ended.
            if (_updateNAMFilesThread == null || !_updateNAMFilesThread.IsAlive) return;

            await Task.Run(() =>
            {
                try
                {
                    // Abort raises ThreadAbortException in the worker. Join then waits until the
                    // worker's finally block has reset _isUpdating and fired UpdateStopped. If
                    // Abort or Join throws, the exception is swallowed and the field is left set.
                    _updateNAMFilesThread.Abort();
                    _updateNAMFilesThread.Join();
                    _updateNAMFilesThread = null;
                }
                catch { }
            });
        }

        public static async Task WaitForUpdateAsync()
        {
            if (_updateNAMFilesThread == null || !_updateNAMFilesThread.IsAlive) return;

            await Task.Run(() =>
            {
                try
                {
                    // Waits without aborting, and clears the field only after the thread has
                    // ended.
                    _updateNAMFilesThread.Join();
                    _updateNAMFilesThread = null;
                }
                catch { }
            });
        }

        public static void UpdateNAMFiles()
        {
            UpdateNAMFiles(RMHelper.GetDatPath(), RMHelper.GetRMCurrentPoolShortcut(), false);
        }

        public static async Task UpdateNAMFilesAsync()
        {
            await Task.Run(() =>
            {
                UpdateNAMFiles();
            });
        }

        public static void UpdateNAMFiles(bool force)
        {
            UpdateNAMFiles(RMHelper.GetDatPath(), RMHelper.GetRMCurrentPoolShortcut(), force);
        }

        public static async Task UpdateNAMFilesAsync(bool force)
        {
            await Task.Run(() =>
            {
                UpdateNAMFiles(force);
            });
        }

        public static void UpdateNAMFiles(string rmDatPath, string poolShortcut)
        {
            UpdateNAMFiles(rmDatPath, poolShortcut, false);
        }

        public static async Task UpdateNAMFilesAsync(string rmDatPath, string poolShortcut)
        {
            await Task.Run(() =>
            {
                UpdateNAMFiles(rmDatPath, poolShortcut);
            });
        }

        public static void UpdateNAMFiles(string rmDatPath, string poolShortcut, bool force)
        {
            // force skips the date check. Otherwise a run already recorded today makes this a
            // no-op that raises no events.
            if (force || !FilesUpToDate(rmDatPath, poolShortcut))
            {
                UpdateNAMFilesInternal(rmDatPath, poolShortcut);
            }
        }

        public static async Task UpdateNAMFilesAsync(string rmDatPath, string poolShortcut, bool force)
        {
            await Task.Run(() =>
            {
                UpdateNAMFiles(rmDatPath, poolShortcut, force);
            });
        }

        private static void UpdateNAMFilesInternal(string rmDatPath, string poolShortcut)
        {
            var addressesResult = false;
            var referenceResult = false;
            var totalAddresses = 0;
            var totalReferences = 0;

            try
            {
                // IsUpdating reads true and UpdateStarted has fired before either phase begins.
                // The outer finally resets the flag and fires UpdateStopped even if a phase
                // throws.
                _isUpdating = true;
                FireUpdateStarted();

                try
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...");

                    // A current and total of -1 mark that the phase has begun but its size is not
                    // yet known. The first real total arrives with StarteProgress.
                    FireUpdateProgress(NAMFileUpdateType.Addresses, -1, -1);

                    var adressenMS = new galvolin.stm.clsAdressenMassenschreiben(rmDatPath, poolShortcut);

                    // The handlers share totalAddresses, so each Progress count is reported
                    // against the total from the latest StarteProgress.
                    adressenMS.StarteProgress += (string sinfo1, int Gesamt1) =>
                    {
                        totalAddresses = Gesamt1;
                        Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...Start: Gesamt = " + Gesamt1.ToString() + " Info = " + sinfo1);
                        FireUpdateProgress(NAMFileUpdateType.Addresses, 0, totalAddresses);
                    };
                    adressenMS.Progress += (int Anzahl1) =>
                    {
                        Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...Progress: Anzahl = " + Anzahl1.ToString());
                        FireUpdateProgress(NAMFileUpdateType.Addresses, Anzahl1, totalAddresses);
                    };
                    adressenMS.BeendeProgress += () =>
                    {
                        Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...Beendet");
                    };

                    addressesResult = adressenMS.ErstelleNamensListenFile();

                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)..." + (addressesResult ? "OK" : "FAILED"));
                }
                catch (ThreadAbortException exta)
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...INFO: " + exta.ToString());
                }
                catch (Exception exa)
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (addresses)...ERROR: " + exa.ToString());
                }
                
                try
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (references)...");

                    FireUpdateProgress(NAMFileUpdateType.References, -1, -1);

                    var aktenMassenschreiben = new galvolin.stm.clsAktenMassenSchreiben(rmDatPath, poolShortcut);

                    // The reference phase has no progress callbacks, so only -1/-1 and then 0/0
                    // are reported for it.
                    totalReferences = 0;

                    FireUpdateProgress(NAMFileUpdateType.References, 0, totalReferences);

                    referenceResult = aktenMassenschreiben.ErstelleNamenslistenFile();

                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (references)..." + (referenceResult ? "OK" : "FAILED"));
                }
                catch (ThreadAbortException exta)
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (references)...INFO: " + exta.ToString());
                }
                catch (Exception exa)
                {
                    Util.WriteLog("SendInternal: UpdateNAMFileAttachments (references)...ERROR: " + exa.ToString());
                }

                // save time
                if (addressesResult && referenceResult)
                {
                    SetLastNAMFilesUpdateDate(rmDatPath, poolShortcut, DateTime.Now);
                }
            }
            finally
            {
                _isUpdating = false;
                FireUpdateStopped();
            }
        }
    }

    /// <summary>
    /// Stellt Einstellungen wie zB Zeitpunkt der letzten
    /// (funktionierenden) Update bereit
    /// </summary>
    [Serializable]
    public class RMNAMFilesUpdaterSettings
    {
        /// <summary>
        /// The MinValue default means a newly created settings object never counts as up to date.
        /// </summary>
        private DateTime _lastNAMFilesUpdateDate = DateTime.MinValue;

        public RMNAMFilesUpdaterSettings()
        { 
            
        }

        public DateTime LastNAMFilesUpdateDate
        {
            get => _lastNAMFilesUpdateDate;
            set => _lastNAMFilesUpdateDate = value;
        }

        public static string GetSettingsFile(string rmDatPath, string poolShortcut)
        {
            // The pool path is concatenated directly with the relative name, so it has to end with
            // a separator; the file lives in the pool's Benutzer folder.
            return RMHelper.GetPoolPath(rmDatPath, poolShortcut) + @"Benutzer\NAMFilesUpdater.Settings";
        }

        public static RMNAMFilesUpdaterSettings Load(string rmDatPath, string poolShortcut)
        {
            return Load(GetSettingsFile(rmDatPath, poolShortcut));

        }

        public static RMNAMFilesUpdaterSettings Load(string file)
        {
            return SerializerHelper.Deserialize<RMNAMFilesUpdaterSettings>(file, "", true);
        }

        public bool Save(string rmDatPath, string poolShortcut)
        {
            return Save(this, GetSettingsFile(rmDatPath, poolShortcut));  
        }

        public static bool Save(RMNAMFilesUpdaterSettings data, string file)
        {
            // Returns true regardless of the serializer's outcome, so a failure shows only if
            // Serialize throws.
            SerializerHelper.Serialize<RMNAMFilesUpdaterSettings>(data, file, "");
            return true;
        }
    }

    public class RMNAMFilesUpdaterProgressEventArgs : EventArgs
    {
        /// <summary>
        /// The default instance has type None and zero counts.
        /// </summary>
        public RMNAMFilesUpdaterProgressEventArgs()
            :
            this(NAMFileUpdateType.None, 0, 0)
        {

        }
        /// <summary>
        /// Current and Total are both -1 when a phase starts and its total is not yet known.
        /// </summary>
        public NAMFileUpdateType UpdateType = NAMFileUpdateType.None;
        public int Current = 0;
        public int Total = 0;

        public RMNAMFilesUpdaterProgressEventArgs(NAMFileUpdateType updateType, int current, int total)
        {
            UpdateType = updateType;
            Current = current;
            Total = total;
        }
    }
}
