/*
 * Keeps the list of POP3 accounts read from accounts.txt in the root's _data folder and mirrors
 * each account's assignment to the accounts section of SETTINGS.INI, with retained assignments in
 * the retentions section. Two FileSystemWatchers reload the list or the assignments when either
 * file is created or changed, and the constructor runs the first load. Assignment changes made on
 * account objects are written to the ini while the settings watcher is paused, so the write is not
 * read back as an outside change. Reloads take the manager lock and then the map's lock, while the
 * indexers take only the map's lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using talrevik.business.epostfach.core.Framework.Helper;
using System.IO;
using talrevik.business.epostfach.core.Framework;
using talrevik.central.trace.utility;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.Framework
{
    /* handles the pop3 accounts stored in the accounts file and handles
     * the assignment of accounts to export/import pop3Klassen
     * and the retention (backup) of this
     */
    public class CRAPop3AccountMan : IDisposable
    {
        #region member declarations

        /// <summary>
        /// Framework instance used for event dispatch, tracing and error logging.
        /// </summary>
        private static CEPFFrameWork _theFrameWork =
						    CEPFFrameWork.getInstance();
        /// <summary>
        /// Account list file, read from the _data subfolder of the root path.
        /// </summary>
        private static string _thePop3AccFile = "accounts.txt";
		/// <summary>
		/// Ini file with per-account assignments and retentions, in the same folder.
		/// </summary>
		private static string _theAssignmentIni = "SETTINGS.INI";
        /// <summary>
        /// Section mapping account key to its current assignment.
        /// </summary>
        private static string _theIniSection = "accounts";
        /// <summary>
        /// Section mapping account key to the assignment kept by a backup request.
        /// </summary>
        private static string _theRetentionSection = "retentions";
        protected const string C_ALLE_ITEM_TEXT = "Alle";
        protected CIniFile _theSettingIni = null;
        /// <summary>
        /// Accounts under two keys: the account key and a second key built as key_name; the
        /// aggregate entry uses its fixed text for both.
        /// </summary>
        protected CDoubleKeyMap<string, 
                                string, 
                                CRAPop3Account> _dicPop3Accounts = null;
        protected FileSystemWatcher _accountFileWatcher = null;
        protected FileSystemWatcher _settingFileWatcher = null;
        /// <summary>
        /// Handlers are cached once in the constructor so every account is subscribed with the same
        /// delegate instances.
        /// </summary>
        protected CRAPop3Account.TRAP3AOnEvent _theCRAPop3Account_OnAssigmentChangedProc = null;
        protected CRAPop3Account.TRAP3AOnEvent _theacc_OnBackupRequestProc = null;
        protected CRAPop3Account.TRAP3AOnEvent _theacc_OnRestoreRequestProc = null;
        /// <summary>
        /// Aggregate entry, created only when the account file has at least one entry.
        /// </summary>
        protected CRAPop3Account.CRAPop3AlleAccount _theAlleAcc = null;
        
        #endregion

        #region default eventargs definition
        public delegate void TRAPAMOnEvent(CRAPop3AccountMan sender, 
                                           TRAPAMEventArgs args);
        /// <summary>
        /// is used if a account list has been renewed
        /// </summary>
        public event TRAPAMOnEvent OnRenewAccountList;
        /// <summary>
        /// is used if the assign of an account is changed
        /// </summary>
        public event TRAPAMOnEvent OnAssignmentChanged;

        /// <summary>
        /// Carries the affected account; OnRenewAccountList passes null because the whole list
        /// changed.
        /// </summary>
        public class TRAPAMEventArgs : EventArgs
        {
            public CRAPop3Account ThePop3Account
            {
                get;
                set;
            }
            
            public TRAPAMEventArgs(CRAPop3Account theAcc)
            {
                ThePop3Account = theAcc;
            }
        }
        #endregion

        #region interface

        #region properties

        /// <summary>
        /// count of accountitems
        /// </summary>
        public int Count
        {
            get
            {
                return _dicPop3Accounts.Count;
            }
        }

        #endregion

        /// <summary>
        /// returns the account by index
        /// </summary>
        /// <param name="idx"></param>
        /// <returns>item or null</returns>
        public CRAPop3Account this[int idx]
        {
            get
            {
                CRAPop3Account theItem = null;
                // An index outside 0..Count-1 returns null rather than throwing.
                if (idx >= 0 && idx < Count)
                {
                        lock (_dicPop3Accounts.TheLockObject)
                        {
                            theItem = _dicPop3Accounts.ElementAt(idx).Value;
                        }
                }
                return theItem;
            }
        }
        /// <summary>
        /// returns the account by name (RamStorage)
        /// </summary>
        /// <param name="sName"></param>
        /// <returns>item or null</returns>
        public CRAPop3Account this[string sName]
        {
            get
            {
                CRAPop3Account theItem = null;
                lock (_dicPop3Accounts.TheLockObject)
                {
                    // Looks up the second key, so a regular account is found by "key_name", for
                    // example "k1_Mail", not by its account key alone.
                    if (_dicPop3Accounts.ContainsKey2(sName))
                    {
                        theItem = _dicPop3Accounts.getValueOfKey2(sName);
                    }
                }
                return theItem;
            }
        }

        #endregion interface

        #region member properties

        protected string _theEPFRootPath = "";

        #endregion member properties

        protected object _thisLock = new object();

        /// <summary>
        /// Order matters: the map and the ini must exist and the handlers must be cached before
        /// init, because init loads the file and subscribes each account right away.
        /// </summary>
        public CRAPop3AccountMan(string sEPFRootPath)
        {
            _dicPop3Accounts = 
                new CDoubleKeyMap<string, 
                    string, 
                    CRAPop3Account>();
            _theEPFRootPath = sEPFRootPath;
            // The ini path resolves to root\_data\SETTINGS.INI.
            _theSettingIni = new CIniFile(Path.Combine(_theEPFRootPath,
                                           "_data\\" + _theAssignmentIni),
                                          1024);
            _theCRAPop3Account_OnAssigmentChangedProc =
                new CRAPop3Account.TRAP3AOnEvent(CRAPop3Account_OnAssignmentChanged);
            _theacc_OnBackupRequestProc =
                new CRAPop3Account.TRAP3AOnEvent(acc_OnBackupRequest);
            _theacc_OnRestoreRequestProc =
                new CRAPop3Account.TRAP3AOnEvent(acc_OnRestoreRequest);
            init();
        }

        private void init()
        {
            initFileWatcher();
        }

        private void initFileWatcher()
        {
            // The null checks keep existing watchers on repeated calls.
            if (_accountFileWatcher == null)
            {
                // Create a new FileSystemWatcher 
                _accountFileWatcher = 
                    new FileSystemWatcher(Path.
                                          Combine(_theEPFRootPath, "_data"));

                // Only watch accounts file
                _accountFileWatcher.Filter = _thePop3AccFile;
                // Only the _data folder itself is watched, not its subfolders.
                _accountFileWatcher.IncludeSubdirectories =
                    false;
                // Add event handlers.
                _accountFileWatcher.Created +=
                    new FileSystemEventHandler(_accountFileWatcher_Created);
                _accountFileWatcher.Changed +=
                    new FileSystemEventHandler(_accountFileWatcher_Changed);
                // Begin watching.
                _accountFileWatcher.EnableRaisingEvents = true;
            }
            if (_settingFileWatcher == null)
            {
                // Create a new FileSystemWatcher 
                _settingFileWatcher =
                    new FileSystemWatcher(Path.
                                          Combine(_theEPFRootPath, "_data"));
                // Only watch assign ini
                _settingFileWatcher.Filter = _theAssignmentIni;
                _settingFileWatcher.IncludeSubdirectories =
                    false;
                // Add event handlers.
                _settingFileWatcher.Created +=
                    new FileSystemEventHandler(_settingFileWatcher_Created);
                _settingFileWatcher.Changed +=
                    new FileSystemEventHandler(_settingFileWatcher_Changed);

                // Begin watching.
                _settingFileWatcher.EnableRaisingEvents = true;
            }

            // Runs the first load even when no file event has occurred yet.
            accountListChanged();
        }

        private void releaseFileWatcher()
        {
            // Disposing stops the watchers; the fields are nulled so initFileWatcher could create
            // new ones.
            if (_accountFileWatcher != null)
                _accountFileWatcher.Dispose();
            _accountFileWatcher = null;

            if (_settingFileWatcher != null)
                _settingFileWatcher.Dispose();
            _settingFileWatcher = null;
        }

        private void assignmentChanged()
        {
            // Runs on a watcher thread; both locks keep the map from being cleared or refilled
            // during the loop.
            lock (_thisLock)
            {
                lock (_dicPop3Accounts.TheLockObject)
                {
                    foreach (KeyValuePair<string, CRAPop3Account> kv in _dicPop3Accounts)
                    {
                        string sNewAssignment = _theSettingIni.readValue(_theIniSection,
                                                                         kv.Value.AccountKey,
                                                                         "");

                        // The change is detected before the quiet update, because setAssignmentKey
                        // raises no event and therefore nothing writes back to the ini.
                        bool bChanged = kv.Value.AssignmentKey != sNewAssignment;
                        // For the aggregate entry the override ignores this value and recomputes
                        // from its siblings.
                        kv.Value.setAssignmentKey(sNewAssignment);
                        if (bChanged)
                        {
                            // Only accounts whose value really changed are reported to listeners.
                            _theFrameWork.postEvent(OnAssignmentChanged,
                                this, new TRAPAMEventArgs(kv.Value));
                        }
                    }
                }
            }
        }

        private void accountListChanged()
        {
            lock (_thisLock)
            {
                string s = "";
                try
                {
                    // A missing or unreadable file is logged and the current list is kept
                    // unchanged, with no renew event posted.
                    s = File.ReadAllText(Path.Combine(_theEPFRootPath, "_data\\" + _thePop3AccFile));
                }
                catch (Exception ex)
                {
                    _theFrameWork.logErr(this, ex);
                    return;
                }
                lock (_dicPop3Accounts.TheLockObject)
                {
                    // The list is rebuilt from scratch; account objects from the previous load are
                    // dropped.
                    _dicPop3Accounts.Clear();
                }
                try
                {
                    // Entries are split on CR, LF and tab, dropping empty pieces; since tab
                    // already ends an entry here, only '|' separates fields inside one. Example:
                    // "k1|Mail|host" gives key k1, name Mail and address host.
                    string[] arrAccounts = s.Split(new char[] { '\n', '\r', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                    string sPop3Address = String.Empty;
                    char[] arrSplitChars = new char[] { '|', '\t' };
                    string sAccKey;
                    string sAccName;
                    string sSettingsValue;
                    int iCountItems = arrAccounts.Count();

                    // The aggregate entry is added before the real accounts with an empty
                    // assignment, which initAssignment later recomputes.
                    if (iCountItems > 0)
                    {
                        _theAlleAcc = new CRAPop3Account.CRAPop3AlleAccount(_dicPop3Accounts, "");
                        lock (_dicPop3Accounts.TheLockObject)
                        {
                            _dicPop3Accounts.Add(_theAlleAcc.AccountKey,
                                                _theAlleAcc.AccountName,
                                                _theAlleAcc);
                        }
                        _theAlleAcc.OnAssignmentChanged += _theCRAPop3Account_OnAssigmentChangedProc;
                        _theAlleAcc.OnBackupRequest += _theacc_OnBackupRequestProc;
                        _theAlleAcc.OnRestoreRequest += _theacc_OnRestoreRequestProc;
                    }
                    for (int i = 0; i < iCountItems; ++i)
                    {
                        string[] arrTemp = arrAccounts[i].Split(arrSplitChars,
                                                            StringSplitOptions.RemoveEmptyEntries);
                        // An entry made only of '|' yields no fields and is skipped.
                        if (arrTemp.Count() == 0)
                            continue;
                        sAccKey = arrTemp[0];

                        // Entries whose key ContainsKey already reports are skipped, so a repeated
                        // key does not add a second account.
                        if (!_dicPop3Accounts.ContainsKey(sAccKey))
                        {
                            sAccName = String.Empty;
                            if (arrTemp.Count() > 1)
                                sAccName = arrTemp[1].Trim();
                            // The address falls back to the name when the entry has only two
                            // fields; with only a key, both stay empty.
                            sPop3Address = sAccName;
                            if (arrTemp.Count() > 2)
                                sPop3Address = arrTemp[2].Trim();

                            // The initial assignment comes from the accounts section and is empty
                            // when the key is absent.
                            sSettingsValue = _theSettingIni.readValue(_theIniSection,
                                                                        sAccKey,
                                                                        "");

                            CRAPop3Account acc = new CRAPop3Account(sAccName,
                                                                    sPop3Address,
                                                                    sAccKey,
                                                                    sSettingsValue);
                            lock (_dicPop3Accounts.TheLockObject)
                            {
                                // Example: key k1 with name Mail gets the second key "k1_Mail".
                                _dicPop3Accounts.Add(sAccKey, 
                                                 String.Format("{0}_{1}", sAccKey, sAccName),
                                                 acc);
                            }
                            acc.OnAssignmentChanged += _theCRAPop3Account_OnAssigmentChangedProc;
                            acc.OnBackupRequest += _theacc_OnBackupRequestProc;
                            acc.OnRestoreRequest += _theacc_OnRestoreRequestProc;
                        }
                    }
                }
                catch (Exception ex)
                {
                    _theFrameWork.logErr(this, ex);
                }
                // The aggregate entry subscribes to the accounts only after the map is full, then
                // computes their common key.
                if (_theAlleAcc != null)
                    _theAlleAcc.initAssignment();
            }
            // Posted outside the manager lock with a null account, telling listeners to re-read
            // the whole list.
            _theFrameWork.postEvent(OnRenewAccountList,
                this, new TRAPAMEventArgs(null));
        }

        #region event proc

        private void CRAPop3Account_OnAssignmentChanged(CRAPop3Account sender, CRAPop3Account.TRAP3AEventArgs args)
        {
            _theFrameWork.funcIn(this);
            try
            {
                // Pausing the settings watcher keeps this write from triggering a reload of the
                // assignments; the finally block turns it back on even if the write throws.
                _settingFileWatcher.EnableRaisingEvents = false;
                // The aggregate entry has no line of its own in the ini; its siblings write their
                // own values through their own change events.
                if (sender != _theAlleAcc)
                    _theSettingIni.writeValue(_theIniSection, sender.AccountKey, args.NewValue);
                _theFrameWork.postEvent(OnAssignmentChanged,
                                 this, new TRAPAMEventArgs(sender));
            }
            catch (Exception)
            {
            }
            finally
            {
                _settingFileWatcher.EnableRaisingEvents = true;
            }
            _theFrameWork.funcOut(this);
        }

        private void acc_OnRestoreRequest(CRAPop3Account sender, CRAPop3Account.TRAP3AEventArgs args)
        {
            _theFrameWork.funcIn(this);
            try
            {
                _settingFileWatcher.EnableRaisingEvents = false;
                // sender has been emptied account assignment
                // so, now we restore the assignment by accounts
                // retention setting
                string sTargetAssignment = args.NewValue;
                // The argument is not trusted alone: the current ini value and the retention are
                // read fresh for the check below.
                string sAssignment = _theSettingIni.readValue(_theIniSection, sender.AccountKey, "");

                // A restore applies only when the ini still shows no assignment and the retained
                // value equals the target. Example: retention "Exp1", target "Exp1" and an empty
                // assignment write "Exp1"; a target "Exp2" changes nothing.
                string sRetention = _theSettingIni.readValue(_theRetentionSection, sender.AccountKey, "");
                // no assignment and sender still has retentionKey
                if (sAssignment == "" && sRetention.CompareTo(sTargetAssignment) == 0)
                {
                    // The ini is written first and the account is then updated quietly, so no
                    // OnAssignmentChanged follows the restore.
                    _theSettingIni.writeValue(_theIniSection, sender.AccountKey, sTargetAssignment);
                    sender.setAssignmentKey(sTargetAssignment);
                }

            }
            catch (Exception)
            {
            }
            finally
            {
                _settingFileWatcher.EnableRaisingEvents = true;
            }
            _theFrameWork.funcOut(this);
        }

        private void acc_OnBackupRequest(CRAPop3Account sender, CRAPop3Account.TRAP3AEventArgs args)
        {
            _theFrameWork.funcIn(this);
            try
            {
                _settingFileWatcher.EnableRaisingEvents = false;
                // The previous assignment arrives as OldValue; an empty one leaves the stored
                // retention as it is.
                string sBackupAssign = args.OldValue;
                
                if (!string.IsNullOrEmpty(sBackupAssign))
                {
                    // Overwrites any earlier retention for this account.
                    _theSettingIni.writeValue(_theRetentionSection, sender.AccountKey, sBackupAssign);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                _settingFileWatcher.EnableRaisingEvents = true;
            }
            _theFrameWork.funcOut(this);
        }

        /// <summary>
        /// FileSystemWatcher raises its events on thread pool threads, hence the locking inside the
        /// methods called here.
        /// </summary>
        private void _settingFileWatcher_Changed(object sender, FileSystemEventArgs e)
        {
            _theFrameWork.funcIn(this);
            assignmentChanged();
            _theFrameWork.funcOut(this);
        }

        private void _settingFileWatcher_Created(object sender, FileSystemEventArgs e)
        {
            assignmentChanged();
        }

        /// <summary>
        /// Any change to accounts.txt triggers a full reload; if the file cannot be read at that
        /// moment, the error is logged and the previous list stays.
        /// </summary>
        private void _accountFileWatcher_Changed(object sender, FileSystemEventArgs e)
        {
            _theFrameWork.funcIn(this);
            accountListChanged();
            _theFrameWork.funcOut(this);
        }


        private void _accountFileWatcher_Created(object sender, FileSystemEventArgs e)
        {
            accountListChanged();
        }



        #endregion events

        #region impl. IDisposable interface

        /// <summary>
        /// The watchers are released first so no new file event starts a reload after the map is
        /// cleared.
        /// </summary>
        public void Dispose()
        {
            releaseFileWatcher();
            _dicPop3Accounts.Clear();
        }

        #endregion

    }
}
