/*
 * Models a POP3 account entry with a fixed key, name and address, plus an assignment key that can
 * change. It raises framework events when that key changes or when a backup or restore of it is
 * requested. Setting AssignmentKey through the property fires OnAssignmentChanged only on a real
 * change, while setAssignmentKey updates the value quietly. The nested aggregate entry shares the
 * account map with its siblings: setting its key pushes the value into every other entry, and each
 * sibling change makes it recompute the key they all hold in common, or an empty string when they
 * differ. A reentry flag keeps its own distribution from triggering that recomputation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework;
using talrevik.central.trace.utility;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.Framework
{
    public class CRAPop3Account
    {
        #region default eventargs definition

        /// <summary>
        /// Handler shape shared by all three account events; the sender is the account whose
        /// assignment is involved.
        /// </summary>
        public delegate void TRAP3AOnEvent(CRAPop3Account sender, TRAP3AEventArgs args);
        /// <summary>
        /// is used if a account's assign has been changed
        /// </summary>
        public virtual event TRAP3AOnEvent OnAssignmentChanged;
        public event TRAP3AOnEvent OnBackupRequest;
        public event TRAP3AOnEvent OnRestoreRequest;

        /// <summary>
        /// Carries the assignment key before and after an event; backup requests fill only OldValue
        /// and restore requests only NewValue, leaving the other one empty.
        /// </summary>
        public class TRAP3AEventArgs : EventArgs
        {
            /// <summary>
            /// the old value
            /// </summary>
            public string OldValue
            {
                get;
                set;
            }
            /// <summary>
            /// the new value
            /// </summary>
            public string NewValue
            {
                get;
                set;
            }

            public TRAP3AEventArgs(string sOldValue,
                                   string sNewValue)
            {
                OldValue = sOldValue;
                NewValue = sNewValue;
            }
        }
        /// <summary>
        /// One framework instance shared by every account, used to dispatch events and to log
        /// errors.
        /// </summary>
        protected static CEPFFrameWork _theFW =
            CEPFFrameWork.getInstance();

        #endregion

        #region interface

        /// <summary>
        /// The setter compares through the virtual getter and builds the args before storing, so
        /// OldValue holds the previous key; assigning the same string raises nothing. Example: key
        /// "A" set to "B" stores "B" and sends OnAssignmentChanged with ("A", "B").
        /// </summary>
        public virtual string AssignmentKey
        {
            get
            {
                return _sAssignmentKey;
            }
            set
            {
                if (AssignmentKey != value)
                {
                    TRAP3AEventArgs args =
                        new TRAP3AEventArgs(AssignmentKey, value);
                    _sAssignmentKey = value;
                    _theFW.sendEvent(OnAssignmentChanged,
                                     this, args);
                }
            }
        }
        /// <summary>
        /// key for setting string
        /// </summary>
        public string AccountKey
        {
            get { return _sAccountKey; }
        }
        /// <summary>
        /// name of account
        /// </summary>
        public string AccountName
        {
            get { return _sAccName; }
        }
        /// <summary>
        /// address of the pop3 account
        /// </summary>
        public string Pop3Address
        {
            get { return _sPop3Addr; }
        }

        #endregion member declarations
        protected string _sAccountKey = "";
        protected string _sAccName = "";
        protected string _sPop3Addr = "";
        protected string _sAssignmentKey = "";

        /// <summary>
        /// Stores the four strings as given; no event fires for the initial assignment.
        /// </summary>
        public CRAPop3Account(string sAccName,
                              string sPop3Addr,
                              string sAccKey,
                              string sAssignmentKey)
        {
            _sAccountKey = sAccKey;
            _sAccName = sAccName;
            _sPop3Addr = sPop3Addr;
            _sAssignmentKey = sAssignmentKey;
        }

        /// <summary>
        /// sets the value without changing the settingstring
        /// </summary>
        /// <param name="sAssignmentKey"></param>
        public virtual void setAssignmentKey(string sAssignmentKey)
        {
            // Bypasses the property setter, so no OnAssignmentChanged is raised and no listener
            // writes the value back anywhere.
            _sAssignmentKey = sAssignmentKey;
        }
        /// <summary>
        /// backups the assignment
        /// </summary>
        public virtual void backupAssignment()
        {
            // Only a non-empty key is worth keeping; the posted args carry it as OldValue with an
            // empty NewValue.
            if (_sAssignmentKey != "")
            {
                TRAP3AEventArgs args =
                        new TRAP3AEventArgs(_sAssignmentKey, "");
                _theFW.postEvent(OnBackupRequest,
                                 this, args);
            }
        }
        /// <summary>
        /// restore the assignment
        /// </summary>
        /// <param name="sTargetAssignmentKey"></param>
        public virtual void restoreAssignment(string sTargetAssignmentKey)
        {
            // A restore is requested only while the account has no assignment, so an existing key
            // is never overwritten from here; the target travels as NewValue.
            if (_sAssignmentKey == "")
            {
                TRAP3AEventArgs args =
                    new TRAP3AEventArgs("", sTargetAssignmentKey);
                _theFW.postEvent(OnRestoreRequest,
                                 this, args);
            }
        }

        /// <summary>
        /// represent the account entry [Alle]
        /// </summary>
        public class CRAPop3AlleAccount : CRAPop3Account
        {
            #region member declarations
            /// <summary>
            /// True while setAssignmentKeyForAll runs; it blocks reentry and makes sibling change
            /// notifications skip the recomputation.
            /// </summary>
            protected bool _bOnSetting = false;
            /// <summary>
            /// Handler cached in one field so the same delegate instance is added to every
            /// sibling's OnAssignmentChanged.
            /// </summary>
            protected TRAP3AOnEvent OtherItem_OnAssignmentChangedProc;
            /// <summary>
            /// Map shared with the owner of all entries; it also contains this aggregate entry,
            /// which is why the loops below skip this.
            /// </summary>
            protected CDoubleKeyMap<string, string, CRAPop3Account> _theDic = null;

            /// <summary>
            /// Used as name, address and account key of the aggregate entry.
            /// </summary>
            protected const string C_ALLE_ITEM_TEXT = "[Alle] ";

            #endregion member declarations

            #region interface

            /// <summary>
            /// Writes go to every entry rather than only to this one; reads return the stored
            /// common key.
            /// </summary>
            public override string AssignmentKey
            {
                get
                {
                    return base.AssignmentKey;
                }
                set
                {
                    setAssignmentKeyForAll(value);
                }
            }

            /// <summary>
            /// Passes the fixed text as name, address and key to the base; siblings are not
            /// subscribed until initAssignment runs.
            /// </summary>
            public CRAPop3AlleAccount(CDoubleKeyMap<string, string, CRAPop3Account> theDic,
                                      string sAssignmentKey)
                : base(C_ALLE_ITEM_TEXT,
                       C_ALLE_ITEM_TEXT,
                       C_ALLE_ITEM_TEXT,
                       sAssignmentKey)
            {
                _theDic = theDic;

                OtherItem_OnAssignmentChangedProc =
                        new TRAP3AOnEvent(this.OtherItem_OnAssignmentChanged);
            }
            /// <summary>
            /// sets the actual assignedvalue to the account
            /// </summary>
            public virtual void actualizeAssignment()
            {
                try
                {
                    // Starts from the key of the last map entry; an empty map gives a default pair
                    // with a null Value, and the resulting exception is logged. Example: siblings
                    // holding "X" and "X" leave "X", while "X" and "Y" reset it to an empty
                    // string.
                    string sCommonAssignmentKey =
                                        _theDic.LastOrDefault().Value.AssignmentKey;
                    
                    lock (_theDic.TheLockObject)
                    {
                            foreach (KeyValuePair<string, CRAPop3Account> kv in _theDic)
                            {
                                // This entry is skipped so its own stale value cannot break
                                // agreement; the first sibling that differs ends the scan.
                                if (kv.Value != this && 
                                    kv.Value.AssignmentKey != sCommonAssignmentKey)
                                {
                                    sCommonAssignmentKey = "";
                                    break;
                                }
                            }
                    }
                    
                    // Assigned through the base setter, outside the lock, so a changed result
                    // raises OnAssignmentChanged for this entry instead of redistributing it.
                    base.AssignmentKey = sCommonAssignmentKey; 
                }
                catch (Exception ex)
                {
                    _theFW.logErr(this, ex);
                }
            }
            /// <summary>
            /// distribute the assignment value to all other accounts
            /// </summary>
            /// <param name="sAssignmentKey"></param>
            public virtual void setAssignmentKeyForAll(string sAssignmentKey)
            {
                // Nested calls, such as one coming back through a sibling's change event, return
                // at once.
                if (_bOnSetting) 
                    return;
                _theFW.funcIn(this, sAssignmentKey);
                _bOnSetting = true;
                
                try
                {
                    lock (_theDic.TheLockObject)
                    {
                            foreach (KeyValuePair<string, CRAPop3Account> kv in _theDic)
                            {
                                // Each sibling goes through its property setter, so it raises its
                                // own OnAssignmentChanged when its value actually changes.
                                if (kv.Value != this)
                                    kv.Value.AssignmentKey = sAssignmentKey;
                            }
                    }
                    // Stored last, once every sibling holds the new value, so the common key
                    // matches them.
                    base.AssignmentKey = sAssignmentKey; 
                }
                catch (Exception ex)
                {
                    _theFW.logErr(this, ex);
                }
                // Reset after the catch, so a logged exception does not leave later calls blocked.
                _bOnSetting = false;
                _theFW.funcOut(this, sAssignmentKey);
            }

            #endregion interface

            #region impl. interface

            public virtual void initAssignment()
            {
                try
                {
                    // Without a map there is nothing to watch or compare.
                    if (_theDic == null)
                        return;
                    lock (_theDic.TheLockObject)
                    {
                        foreach (KeyValuePair<string, CRAPop3Account> kv in _theDic)
                        {
                            if (kv.Value != this)
                            {
                                // Subscribing every sibling makes any later change to one of them
                                // recompute the common key.
                                kv.Value.OnAssignmentChanged += OtherItem_OnAssignmentChangedProc;
                            }
                        }
                    }
                    // Sets the initial common key once the subscriptions exist.
                    actualizeAssignment();
                }
                catch (Exception ex)
                {
                    _theFW.logErr(this, ex);
                }
            }

            private void OtherItem_OnAssignmentChanged(CRAPop3Account sender, TRAP3AEventArgs args)
            {
                try
                {
                    // Changes caused by its own distribution are ignored; the common key is set
                    // once at the end of that run.
                    if (_bOnSetting) return;
                    actualizeAssignment();
                }
                catch (Exception ex)
                {
                    _theFW.logErr(this, ex);
                }
            }

            /// <summary>
            /// The aggregate entry keeps no retention of its own.
            /// </summary>
            public override void backupAssignment()
            {
                // do nothing
            }

            public override void restoreAssignment(string sTargetAssignmentKey)
            {
                // do nothing
            }

            /// <summary>
            /// The passed value is ignored and the key is recomputed from the siblings, so a stored
            /// value for this entry cannot override what they hold.
            /// </summary>
            public override void setAssignmentKey(string sAssignmentKey)
            {
                actualizeAssignment();
            }

            #endregion impl. interface
        }
    }
}
