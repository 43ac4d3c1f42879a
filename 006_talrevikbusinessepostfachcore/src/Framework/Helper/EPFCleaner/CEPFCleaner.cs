/*
 * Cleans an e-mailbox document tree whose E-Fach folders are two-digit directories under the EPF
 * root. It deletes .dat files and *_FILES folders whose document is gone, removes E-Fach folders
 * that are empty and have no import configured, deletes SETTINGS_xx.INI files of missing folders
 * and drops mask-file entries that have no folder. start or startAsync leads to startCleaning,
 * which checks the due date derived from the interval and last date kept in an ini file, collects
 * the folders into _dicFoundEFachDir and runs the steps in a fixed order. Every step is skipped
 * once ShouldStop is set, and the last date is saved only after an unstopped run. Progress goes
 * out through OnProgress with _iProgress, and the EPFCleanSim switch keeps the messages but
 * suppresses deletions and the mask-file save.
 */
using System;
using System.Collections.Generic;
using System.IO;

using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.Framework.Helper.EPFCleaner;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.central.trace.utility;
using talrevik.central.routines;
using talrevik.business.stammdaten;


namespace talrevik.business.epostfach.core.Framework.Helper.EPFCleaner
{
    public class CEPFCleaner
    {
        /// <summary>
        /// Running and ShouldStop are read and written both from the caller's thread and from the
        /// run started by startAsync, so each flag has its own lock object.
        /// </summary>
        private bool _bRunning = false;
        private bool _bShouldStop = false;        
        private object _bRunningLock = new object();
        private object _bShouldStopLock = new object();
        
        /// <summary>
        /// Switch name passed to CIstInEntwicklung.isSet; while it is set, the cleaner logs and
        /// posts what it would delete, with a "!!!Simulation!!!" prefix, but deletes nothing.
        /// </summary>
        protected const string C_283_PARAM_SIMULATION = "EPFCleanSim";        
        /// <summary>
        /// E-Fach IDs run from 00 to 99; removeUnusedIniFiles probes exactly this many IDs, and the
        /// progress formulas use the value as their step size.
        /// </summary>
        protected const int C_MAX_EFACH_COUNT = 100;
        /// <summary>
        /// Divisor in the progress formulas; it caps each per-folder loop at 100 / 5 = 20 progress
        /// points above the value the loop started from.
        /// </summary>
        protected const int C_PERCENT_FACTOR = 5;
        private static string c_sFileMsgPrefix = "Bereinigung von Dateien: ";
        private static string c_sDirMsgPrefix = "Bereinigung von Unterverzeichnissen: ";
        /// <summary>
        /// This one ini file holds both the interval and the last cleaning date, under
        /// C_INI_SECTION.
        /// </summary>
        protected string C_INIFILE_PATH = CEPFDataConvention.CEPFFileNameDef.TheEPFSettingIni;
        protected const string C_INI_SECTION = "EPFCleaner-1.0";
        protected const string C_INI_INTERVAL_KEY = "CleaningInterval";
        protected const string C_INI_LASTDONE_KEY = "LastCleaningDate";
        protected const int C_MAX_JOURNAL_LINES = 10 * 1000;

        /// <summary>
        /// Stored in the ini as its int value; calcDueDate treats eDefault like eOnceAWeek.
        /// </summary>
        public enum TCleaningInterval { eDefault = 0, eEverytime, eEveryday, eOnceAWeek, eOnceAMonth, eNever };
        
        /// <summary>
        /// Maps the two-digit folder name, which is the E-Fach ID, to the folder's full path;
        /// filled by grabExistingEFachDirs and walked by the first three cleaning steps.
        /// </summary>
        protected Dictionary<string, string> _dicFoundEFachDir = null;
        /// <summary>
        /// Stays null until grabExistingEFachDirs loads it; once it is non-null, later grabs on
        /// this instance return early.
        /// </summary>
        protected CRAMaskenDatei _theMaskenDatei = null;
        protected DateTime _dtLastCleaningDate;
        protected TCleaningInterval _cleaningInterval;
        protected CEPFFrameWork _theFW = CEPFFrameWork.getInstance();
        /// <summary>
        /// Progress value attached to every posted event; each step raises it from the value the
        /// previous step left, and a run ends with Int32.MaxValue.
        /// </summary>
        int _iProgress;

        
        public event CEventGenericDefs.TEFEventOnProgress OnProgress;
        public CEPFCleaner()
        {
            init();
        }
        public CEPFFrameWork TheFW
        {
            get { return _theFW; }
        }
        /// <summary>
        /// The setter writes the new interval to the ini at once, so it survives a restart; init
        /// reads it back.
        /// </summary>
        public virtual TCleaningInterval TheCleaningInterval
        {
            get { return _cleaningInterval; }
            set 
            { 
                _cleaningInterval = value;
                CIniFile theCleaningIni = new CIniFile(C_INIFILE_PATH);
                theCleaningIni.writeValue(C_INI_SECTION, C_INI_INTERVAL_KEY, (int)_cleaningInterval);
            }
        }
        public virtual DateTime TheLastCleaningDate
        {
            get { return _dtLastCleaningDate; }
        }        
        /// <summary>
        /// Recomputed on every read from the current interval and last date.
        /// </summary>
        public virtual DateTime TheDueCleaningDate
        {
            get { return calcDueDate(); }
        }
        public virtual bool IsRunning
        {
            get { return Running; }
        }
        /// <summary>
        /// Compares calendar dates only: with eEveryday and a last run on some evening, cleaning
        /// becomes due from midnight of the next day, not 24 hours later.
        /// </summary>
        public virtual bool shouldStartCleaning()
        {
            DateTime dtDue = TheDueCleaningDate;
            return DateTime.Now.Date >= dtDue.Date;
        }      
        /// <summary>
        /// Returns at once while a run is active. Otherwise it clears ShouldStop, so a stop meant
        /// for an earlier run cannot abort this one, and has the framework call startCleaning by
        /// name asynchronously; startCleaning sets Running itself.
        /// </summary>
        public virtual void startAsync()
        {
            if (IsRunning) return;
            
            TheFW.funcIn(this);
            ShouldStop = false;
            Running = false;
            TheFW.asyncCall<CEPFCleaner>(this, "startCleaning");
            TheFW.funcOut(this);
        }      
        /// <summary>
        /// Only sets the flag; the steps check it between folders and files, so the item in
        /// progress finishes and startCleaning still posts its final event.
        /// </summary>
        public virtual void stopAsync()
        {
            ShouldStop = true;
        }      
        /// <summary>
        /// Runs the whole cleaning on the caller's thread; unlike startAsync, it leaves ShouldStop
        /// as it is.
        /// </summary>
        public virtual void start()
        {            
            startCleaning();            
        }
        protected bool Running
        {
            get { lock(_bRunningLock){ return _bRunning; }}
            set { lock(_bRunningLock){ _bRunning = value; }}
        }
        protected bool ShouldStop
        {
            get { lock(_bShouldStopLock){ return _bShouldStop; }}
            set { lock(_bShouldStopLock){ _bShouldStop = value; }}
        }
        /// <summary>
        /// Called by the constructor. A missing last date falls back to
        /// CEPFDataConvention.EmptyDate and a missing interval to eEverytime, so calcDueDate
        /// reports a fresh installation as due at once.
        /// </summary>
        protected virtual void init()
        {            
            CIniFile theCleaningIni = new CIniFile(C_INIFILE_PATH);
            
            Running = false;
            ShouldStop = false;

            _dtLastCleaningDate = theCleaningIni.readValue(C_INI_SECTION, C_INI_LASTDONE_KEY, CEPFDataConvention.EmptyDate);
            _cleaningInterval = (TCleaningInterval)theCleaningIni.readValue(C_INI_SECTION, C_INI_INTERVAL_KEY, (int)TCleaningInterval.eEverytime);

            _dicFoundEFachDir = new Dictionary<string,string>();            
        }       
        /// <summary>
        /// An empty last date makes the cleaning due now unless the interval is eNever. Otherwise
        /// the interval is added to the last date: eOnceAMonth adds a flat 30 days, so a run on day
        /// 1 of a 31-day month is next due on day 31. eEverytime always yields now and eNever
        /// yields EmptyDate. An int from the ini outside the enum matches no case and returns the
        /// last date itself.
        /// </summary>
        protected DateTime calcDueDate()
        {
            DateTime dtDueDate = TheLastCleaningDate;
            if (CEPFDataConvention.isEmpty(dtDueDate) && TheCleaningInterval != TCleaningInterval.eNever)
            {
                dtDueDate = DateTime.Now;
                return dtDueDate;
            }

            switch (TheCleaningInterval)
            {
                case TCleaningInterval.eDefault:
                case TCleaningInterval.eOnceAWeek:
                    dtDueDate = dtDueDate.AddDays(7);
                    break;

                case TCleaningInterval.eEverytime:
                    dtDueDate = DateTime.Now;
                    break;

                case TCleaningInterval.eEveryday:
                    dtDueDate = dtDueDate.AddDays(1);
                    break;

                case TCleaningInterval.eOnceAMonth:
                    dtDueDate = dtDueDate.AddDays(30);
                    break;
                case TCleaningInterval.eNever:
                    dtDueDate = CEPFDataConvention.EmptyDate;
                    break;
            }

            return dtDueDate;
        } 
        // Funktionale Hauptmethode, steuert die Aktionen des Bereinigungsvorgangs
        protected virtual void startCleaning()
        {
            // Running is set here rather than in startAsync and reset in the finally block, so
            // IsRunning covers exactly the body of this method.
            TheFW.funcIn(this);
            Running = true;
            try
            {
                // When the cleaning is not due, the method logs the due date and returns; the
                // finally block still posts the completion event.
                if (!shouldStartCleaning())
                {
                    TheFW.logInfo(this, "EPF cleaning is not necessary, due on {0}", TheDueCleaningDate.Date);
                    return;
                }
                                                
                // Must come first: the three per-folder steps iterate _dicFoundEFachDir, and
                // synchronizeMaskenDatei uses the mask file loaded here.
                grabExistingEFachDirs();
                _iProgress = 0;
                // Order matters. Orphaned .dat files and *_FILES folders go first, so they are
                // gone when removeUnusedEFachs counts a folder's files. Ini files and mask entries
                // are checked after folders were deleted, so a folder removed in this run also
                // loses its SETTINGS_xx.INI and its mask entry. Each step catches and logs its own
                // exceptions, so a failing step does not prevent the next one.
                if (false == ShouldStop) removeUnusedFiles();                               
                if (false == ShouldStop) removeUnusedSubDirs();
                if (false == ShouldStop) removeUnusedEFachs();
                if (false == ShouldStop) removeUnusedIniFiles();
                if (false == ShouldStop) synchronizeMaskenDatei();
                // Skipped after a stop, so a stopped run keeps the old date and the cleaning stays
                // due.
                if (false == ShouldStop) actualizeCleaningDate(DateTime.Now);
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            finally
            {
                // The final event always carries Int32.MaxValue as its progress, whether the run
                // finished, was not due, was stopped or failed.
                _iProgress = Int32.MaxValue;
                postEvent("Der Bereinigungsprozess des E-Postfaches ist abgeschlossen.");
                Running = false;
            }
            TheFW.funcOut(this);
        }
        /// <summary>
        /// For each found E-Fach folder, removes .dat files whose document no longer exists,
        /// through removeUnusedEFachFiles, and raises the progress per folder.
        /// </summary>
        protected virtual void removeUnusedFiles()
        {
            TheFW.funcIn(this);
            try
            {
                string sMsg = "E-Fach {0}";
                if (CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION)) sMsg = "!!!Simulation!!! -- " + sMsg;

                // Progress for folder k of n (counting from 1) is start + k * 100 / n / 5,
                // truncated. With 4 folders that gives +5, +10, +15, +20, so the loop adds at most
                // 20. With no folders the loop never runs and the division is never reached.
                int iEFachMaxPercentClimb = 0;
                int iProgressSave = _iProgress;
                int iDirCount = _dicFoundEFachDir.Count;
                double iPercentMaxCountFactor = CEPFCleaner.C_MAX_EFACH_COUNT;
                                
                foreach (KeyValuePair<string, string> kv in _dicFoundEFachDir)
                {
                    // Checked before each folder; after a stop, _iProgress stays where the last
                    // folder set it.
                    if (ShouldStop) break;

                    string sEFachID = kv.Key;
                    string sEFachDir = kv.Value;
                    string sMsgCur = string.Format(sMsg, sEFachID);

                    iEFachMaxPercentClimb = (int)(iPercentMaxCountFactor / iDirCount / CEPFCleaner.C_PERCENT_FACTOR);
                    iPercentMaxCountFactor += C_MAX_EFACH_COUNT;
                    _iProgress = iProgressSave + iEFachMaxPercentClimb;

                    removeUnusedEFachFiles(sEFachDir, sMsgCur);                    
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(this);
        }
        /// <summary>
        /// Same loop and progress scheme as removeUnusedFiles, but removes *_FILES folders whose
        /// document is gone, through removeUnusedEFachSubDirs.
        /// </summary>
        protected virtual void removeUnusedSubDirs()
        {
            TheFW.funcIn(this);
            try
            {
                string sMsg = "E-Fach {0}";
                if (CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION)) sMsg = "!!!Simulation!!! -- " + sMsg;

                int iEFachMaxPercentClimb = 0;
                int iProgressSave = _iProgress;
                int iDirCount = _dicFoundEFachDir.Count;
                double iPercentMaxCountFactor = CEPFCleaner.C_MAX_EFACH_COUNT;
                                                
                foreach (KeyValuePair<string, string> kv in _dicFoundEFachDir)
                {
                    if (ShouldStop) break;

                    string sEFachID = kv.Key;
                    string sEFachDir = kv.Value;
                    string sMsgCur = string.Format(sMsg, sEFachID);

                    iEFachMaxPercentClimb = (int)(iPercentMaxCountFactor / iDirCount / CEPFCleaner.C_PERCENT_FACTOR);
                    iPercentMaxCountFactor += C_MAX_EFACH_COUNT;
                    _iProgress = iProgressSave + iEFachMaxPercentClimb;

                    removeUnusedEFachSubDirs(sEFachDir, sMsgCur);
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(this);
        }
        /// <summary>
        /// Same loop and progress scheme; each found folder goes to removeUnusedEFachDir, which
        /// deletes it only when it is not 00, holds no counted files and has no import configured.
        /// </summary>
        protected virtual void removeUnusedEFachs()
        {
            TheFW.funcIn(this);
            try
            {
                string sMsg = "E-Fach {0}";
                if (CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION)) sMsg = "!!!Simulation!!! -- " + sMsg;

                int iEFachMaxPercentClimb = 0;
                int iProgressSave = _iProgress;
                int iDirCount = _dicFoundEFachDir.Count;
                double iPercentMaxCountFactor = CEPFCleaner.C_MAX_EFACH_COUNT;
                
                foreach (KeyValuePair<string, string> kv in _dicFoundEFachDir)
                {
                    if (ShouldStop) break;

                    string sEFachID = kv.Key;
                    string sEFachDir = kv.Value;
                    string sMsgCur = string.Format(sMsg, sEFachID);                                                            

                    iEFachMaxPercentClimb = (int)(iPercentMaxCountFactor / iDirCount / CEPFCleaner.C_PERCENT_FACTOR);
                    iPercentMaxCountFactor += C_MAX_EFACH_COUNT;
                    _iProgress = iProgressSave + iEFachMaxPercentClimb;

                    removeUnusedEFachDir(sEFachID, sEFachDir, sMsgCur);
                }

            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(this);
        }
        /// <summary>
        /// Probes the fixed IDs 00 to 99 instead of _dicFoundEFachDir, so settings files of folders
        /// deleted earlier in this run, or by hand, are found too. A SETTINGS_xx.INI in the root's
        /// _data folder is deleted when folder xx does not exist, except for 00 and except in
        /// simulation.
        /// </summary>
        protected virtual void removeUnusedIniFiles()
        {
            TheFW.funcIn(this);
            try
            {
                string sRootDir = CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir;
                string sDefIniFName = "SETTINGS_{0}.INI";
                // In simulation, the prefix becomes part of the formatted name; that name then
                // only appears in messages, because the deletion is skipped.
                if (CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION)) sDefIniFName = "!!!Simulation!!! -- " + sDefIniFName;

                CFileGrabber theFG = new CFileGrabber();
                int iMaxProgressValue = 0;
                int iProgressSave = _iProgress;
                int iMaxLoop = C_MAX_EFACH_COUNT;
                double iPercentMaxCountFactor = CEPFCleaner.C_MAX_EFACH_COUNT;

                for (int i = 0; i < C_MAX_EFACH_COUNT; ++i)                
                {
                    if (ShouldStop) break;

                    string sEFachID = string.Format("{0:00}", i);
                    string sEFachDir = Path.Combine(sRootDir, sEFachID);
                    string sIniFName = string.Format(sDefIniFName, sEFachID);
                    string sFullIniFName = Path.Combine(sRootDir, @"_data\" + sIniFName);
                    string sMsgCur = sIniFName;
                    
                    // With 100 fixed steps, progress rises by (i + 1) * 100 / 100 / 5, truncated:
                    // 0 for IDs 00 to 03, 1 from ID 04, and up to +20 at ID 99.
                    iMaxProgressValue = (int)(iPercentMaxCountFactor / iMaxLoop / CEPFCleaner.C_PERCENT_FACTOR);
                    iPercentMaxCountFactor += C_MAX_EFACH_COUNT;
                    _iProgress = iProgressSave + iMaxProgressValue;
                    // An event is posted for every probed ID, whether a file is deleted or not.
                    postEvent(sMsgCur);
                    
                    if (false == Directory.Exists(sEFachDir) &&
                        false == sEFachID.Equals("00") &&
                        false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                    {
                        // Delete failures are swallowed without a log entry, and the loop goes on
                        // with the next ID.
                        try
                        {
                            if (File.Exists(sFullIniFName))
                            {
                                File.Delete(sFullIniFName);
                                TheFW.logInfo(this, "{0} wurde gelöscht!", sMsgCur);
                            }
                        }
                        catch { }
                    }
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(this);
        }

        /// <summary>
        /// Repairs and prunes the mask file. It makes sure entry 00 exists and is named
        /// "Allgemein", removes entries whose folder no longer exists, and saves only when
        /// something changed.
        /// </summary>
        protected virtual void synchronizeMaskenDatei()
        {
            TheFW.funcIn(this);
            try
            {
                string sRootDir = CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir;                

                string sEFachID;
                List<string> lsLeereEintraege = new List<string>();
                int iProgressCur = _iProgress;
                string sMsgPrefix = CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION) ? "!!!Simulation!!! " : "";
                string sMsgCur;
                bool bDataChanged = false;

                // Beginne mit Bereinigung der Keymapdatei
                _iProgress = (iProgressCur + 10);
                sMsgCur = sMsgPrefix + "Die Maskendatei wird ggf. angepasst...";
                postEvent(sMsgCur);
                TheFW.logInfo(this, sMsgCur);

                if (false == _theMaskenDatei.Exists("00"))
                {
                    TheFW.logInfo(this, "die Maskendatei wurde manipuliert. 00 fehlt und wird automatisch hinzugefügt!");
                    // The 00 repairs change the in-memory mask file even in simulation; only the
                    // save further down is suppressed then.
                    _theMaskenDatei.add("00", "Allgemein");
                    bDataChanged = true;
                }

                string sDescState00 = _theMaskenDatei["00"].ToLower();
                // Old descriptions of 00 are compared in lower case and replaced by a remove
                // followed by an add.
                if (sDescState00 == "e-fach allgemein" || sDescState00 == "e-efach allgemein")
                {
                    _theMaskenDatei.remove("00");
                    _theMaskenDatei.add("00", "Allgemein");
                    bDataChanged = true;
                }                

                // IDs are only collected here and removed in the next loop, because removing
                // entries while walking by index would shift the later ones and skip some.
                for (int i = 0; i < _theMaskenDatei.Count; ++i)
                {
                    sEFachID = _theMaskenDatei.getKey(i);
                    if (false == Directory.Exists(Path.Combine(sRootDir, sEFachID)) &&
                        sEFachID.Equals("00") == false)
                    {
                        lsLeereEintraege.Add(sEFachID);
                    }
                }
                
                // Markiere Dateien für Bereinigung zum Löschen
                sMsgCur = sMsgPrefix + "Die Maskendatei wird ggf. aktualisiert...";
                postEvent(sMsgCur);
                TheFW.logInfo(this, sMsgCur);                

                foreach (string sLeererEintrag in lsLeereEintraege)
                {
                    // In simulation, entries stay in the mask file, yet the message below still
                    // reports them as deleted.
                    if (false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                    { 
                        _theMaskenDatei.remove(sLeererEintrag);
                    }
                    
                    sMsgCur = sMsgPrefix + string.Format("Eintrag {0} wurde gelöscht!", sLeererEintrag);                    
                    TheFW.logInfo(this, sMsgCur);
                }
                _iProgress = (iProgressCur + 20);
                // überschreibe im Fehlerfall ini-Datei
                if (lsLeereEintraege.Count > 0 | bDataChanged)
                {
                    sMsgCur = sMsgPrefix + " Die Maskendatei wurde angepasst!";
                    postEvent(sMsgCur);
                    TheFW.logInfo(this, sMsgCur);

                    if (false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                        _theMaskenDatei.save("");

                    sMsgCur = sMsgPrefix + "Die Maskendatei wurde zurückgespeichert.";
                    postEvent(sMsgCur);
                    TheFW.logInfo(this, sMsgCur);
                }
                else
                {
                    sMsgCur = sMsgPrefix + "Die Anpassung der Maskendatei ist abgeschlossen!";
                    postEvent(sMsgCur);
                    TheFW.logInfo(this, sMsgCur);
                }                                                               
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(this);
        }  
        protected virtual void maintainJournalFile()
        {

        }
        /// <summary>
        /// Updates the field for this process and the ini for later runs; TheLastCleaningDate and
        /// the next due date both derive from this value.
        /// </summary>
        protected virtual void actualizeCleaningDate(DateTime dt)
        {
            _dtLastCleaningDate = dt;
            CIniFile theCleaningIni = new CIniFile(C_INIFILE_PATH);
            theCleaningIni.writeValue(C_INI_SECTION, C_INI_LASTDONE_KEY, dt);
        }
        /// <summary>
        /// Checks two places for orphaned .dat files: the E-Fach folder itself and its .serialized
        /// subfolder, each against the documents in the E-Fach folder.
        /// </summary>
        protected virtual void removeUnusedEFachFiles(string sEFachDir, string sPrevMsg)
        {
            try
            {
                if (false == Directory.Exists(sEFachDir)) return;

                postEvent(sPrevMsg);
                TheFW.logInfo(this, "{0}{1}", CEPFCleaner.c_sFileMsgPrefix, sPrevMsg);

                if (false == ShouldStop) removeUnusedDatFiles(sEFachDir, sEFachDir, sPrevMsg);

                if (false == ShouldStop) removeUnusedDatFiles(sEFachDir, Path.Combine(sEFachDir, ".serialized"), sPrevMsg);
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
        }
        /// <summary>
        /// sDocDir holds the documents and sDatDir is searched for *.dat; if either folder is
        /// missing, nothing happens.
        /// </summary>
        protected virtual void removeUnusedDatFiles(string sDocDir, string sDatDir, string sPrevMsg)
        {
            if (false == Directory.Exists(sDocDir) || false == Directory.Exists(sDatDir)) return;

            CFileGrabber theFG = new CFileGrabber();
            theFG.TheDirectory = sDatDir;
            theFG.TheGrabPattern = "*.dat";
            theFG.TheRegexFilter = "";
            theFG.TheRegexNotFilter = "";
            theFG.start();
            foreach (string sFile in theFG)
            {
                // A stop returns between files, so the current file is never left half handled.
                if (ShouldStop) return;

                FileInfo fi = new FileInfo(sFile);
                removeUnusedDatFile(fi, sDocDir, sPrevMsg);
            }
        }
        /// <summary>
        /// serializedFNameToDocFName gives the document a .dat file belongs to; an empty result
        /// means the name is not recognised, and the file is kept. The .dat file is deleted only
        /// when that document is missing from sDocDir.
        /// </summary>
        protected virtual void removeUnusedDatFile(FileInfo fi, string sDocDir, string sPrevMsg)
        {
            try
            {
                string sDocFName = CEPFDataConvention.CEPFFileNameDef.serializedFNameToDocFName(fi.Name);
                if (String.IsNullOrEmpty(sDocFName)) return;

                if (false == File.Exists(Path.Combine(sDocDir, sDocFName)))
                {
                    if (false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                        File.Delete(fi.FullName);

                    string sMsg = sPrevMsg + string.Format(": Löschen von {0}", fi.Name);
                    postEvent(sMsg);
                    TheFW.logInfo(this, sMsg);
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
        }
        /// <summary>
        /// Looks for folders named *_FILES directly inside the E-Fach folder and passes each one to
        /// removeUnusedEFachSubDir.
        /// </summary>
        protected virtual void removeUnusedEFachSubDirs(string sEFachDir, string sPrevMsg)
        {
            TheFW.funcIn(sEFachDir);
            try
            {
                if (false == Directory.Exists(sEFachDir)) return;

                postEvent(CEPFCleaner.c_sDirMsgPrefix + sPrevMsg);
                TheFW.logInfo(this, "{0}{1}", CEPFCleaner.c_sDirMsgPrefix, sPrevMsg);
                string[] ls = Directory.GetDirectories(sEFachDir, "*_FILES");
                foreach (string sDir in ls)
                {
                    if (ShouldStop) break;

                    DirectoryInfo di = new DirectoryInfo(sDir);
                    removeUnusedEFachSubDir(di, sEFachDir, sPrevMsg);
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            TheFW.funcOut(sEFachDir);
        }
        /// <summary>
        /// Cuts the name at its last underscore to get the owning document: "Brief.htm_FILES"
        /// checks for "Brief.htm". If that file is missing, the folder is deleted with all its
        /// contents.
        /// </summary>
        protected virtual void removeUnusedEFachSubDir(DirectoryInfo di, string sDocDir, string sPrevMsg)
        {
            try
            {
                string sFName = di.Name;
                // Names that do not end in _files, in any letter case, are left alone.
                if (false == sFName.ToLower().EndsWith("_files")) return;

                int iPos = sFName.LastIndexOf("_");
                string sFNameToCheck = sFName.Substring(0, iPos);
                if (false == File.Exists(Path.Combine(sDocDir, sFNameToCheck)))
                {
                    if (false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                        Directory.Delete(di.FullName, true);

                    string sMsg = sPrevMsg + string.Format(": Löschen von {0}", di.Name);
                    postEvent(sMsg);
                    TheFW.logInfo(this, sMsg);
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
        }
        /// <summary>
        /// Deletes an E-Fach folder only after all checks pass in this order: it exists, it is not
        /// 00, isEFachEmpty reports it empty, and neither existsAnyImportOption nor
        /// existsEmailImportOption finds an active import. Any failed check returns without
        /// deleting.
        /// </summary>
        protected virtual void removeUnusedEFachDir(string sEFachID, string sEFachDir, string sPrevMsg)
        {
            try
            {
                // The event is posted before the existence check, so missing folders still show up
                // in the progress.
                postEvent(sPrevMsg);
                if (false == System.IO.Directory.Exists(sEFachDir)) return;

                // Folder 00 is never deleted here; grabExistingEFachDirs recreates it, and
                // synchronizeMaskenDatei keeps its entry.
                if (sEFachID.Equals("00"))
                {
                    TheFW.logInfo(this, "{0} darf nicht gelöscht werden!", sEFachID);
                    return;
                }

                bool bLeer = true;

                if (ShouldStop) return;
                bLeer &= isEFachEmpty(sEFachDir, sPrevMsg);
                if (false == bLeer)
                {
                    TheFW.logInfo(this, "{0} ist nicht leer.", sEFachID);
                    return;
                }

                if (ShouldStop) return;
                bLeer &= false == existsAnyImportOption(sEFachID, sEFachDir, sPrevMsg);
                if (false == bLeer) return;
                
                bLeer &= false == existsEmailImportOption(sEFachID, sEFachDir, sPrevMsg);
                if (false == bLeer) return;
                
                if (false == CIstInEntwicklung.isSet(C_283_PARAM_SIMULATION))
                    System.IO.Directory.Delete(sEFachDir, true);
                
                string sMsg = sPrevMsg + string.Format(": Löschen von {0}", sEFachID);
                postEvent(sMsg);
                TheFW.logInfo(this, sMsg);
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
        }
        /// <summary>
        /// Counts all files the grabber finds in the folder except those whose path ends in
        /// transfer.dat, ignoring case; the folder counts as empty when the count is 0. A missing
        /// folder also counts as empty.
        /// </summary>
        protected virtual bool isEFachEmpty(string sEFachDir, string sPrevMsg)
        {
            bool bLeer = true;
            try
            {
                if (false == Directory.Exists(sEFachDir)) return true;

                CFileGrabber theFG = new CFileGrabber();
                theFG.TheDirectory = sEFachDir;
                theFG.TheGrabPattern = "*.*";
                // (?i) switches on case-insensitive matching for the rest of the pattern.
                theFG.TheRegexNotFilter = ".*((?i)(transfer.dat))$";
                theFG.start();                
                bLeer &= theFG.Count == 0;
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            return bLeer;
        }
        // prüfe auf Importoptionen in SETTINGS.INI für WebAkte, Scan, EGVP, beA, RA-Box, E-Mail-Accounts
        protected virtual bool existsAnyImportOption(string sEFachID, string sEFachDir, string sPrevMsg)
        {
            // Reads the global SETTINGS.INI and the per-folder SETTINGS_xx.INI from the root's
            // _data folder, and returns true at the first active import. WebAkte counts when the
            // global setting names this ID; Scan, Fax and Erv count when the number before the
            // comma is nonzero; RA-Box, beA, beA-KSW and Direct-Scan count when their integer flag
            // is nonzero.
            string sRoot, sFileIni, sEFachFileIni, sValue;
            try
            {                
                sRoot = Path.Combine(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir, "_data");
                sFileIni = Path.Combine(sRoot, "SETTINGS.INI");
                sEFachFileIni = Path.Combine(sRoot, String.Format("SETTINGS_{0}.INI", sEFachID));

                CIniFile theIni = new CIniFile(sFileIni);
                CIniFile theEFachIni = new CIniFile(sEFachFileIni);

                sValue = theIni.readValue("E-Fach-Settings", "WebAkteImportIn", "");
                if (sValue == sEFachID)
                {
                    TheFW.logInfo(this, "{0} WebAkte-Import ist aktiv!", sPrevMsg);
                    return true;
                }

                string sSection = "E-Fach";
                // The default "0," keeps a missing entry inactive and still holds the comma that
                // isOptionActive needs.
                string sDummy = theEFachIni.readValue(sSection, "Scan", "0,");
                sValue = sDummy;
                if (isOptionActive(sDummy))
                {
                    TheFW.logInfo(this, "{0} Scan-Import ist aktiv!", sPrevMsg);
                    return true;
                }
                sDummy = theEFachIni.readValue(sSection, "Fax", "0,");
                sValue = sDummy;
                if (isOptionActive(sDummy))
                {
                    TheFW.logInfo(this, "{0} Fax-Import ist aktiv!", sPrevMsg);
                    return true;
                }
                sDummy = theEFachIni.readValue(sSection, "Erv", "0,");
                sValue = sDummy;
                if (isOptionActive(sDummy))
                {
                    TheFW.logInfo(this, "{0} EGVP-Import ist aktiv!", sPrevMsg);
                    return true;
                }
                int iImportActive = theEFachIni.readValue("imp", "RABoxSelected", 0);
                if (iImportActive != 0)
                {
                    TheFW.logInfo(this, "{0} RA-Box Import ist aktiv!", sPrevMsg);
                    return true;
                }

                iImportActive = theEFachIni.readValue("beA-ImportOrdner", "Selected", 0);
                if (iImportActive != 0)
                {
                    TheFW.logInfo(this, "{0} beA Import ist aktiv!", sPrevMsg);
                    return true;
                }
                iImportActive = theEFachIni.readValue("beaksw", "Selected", 0);
                if (iImportActive != 0)
                {
                    TheFW.logInfo(this, "{0} beA-KSW Import ist aktiv!", sPrevMsg);
                    return true;
                }
                iImportActive = theEFachIni.readValue("DirectScan-imp", "Selected", 0);
                if (iImportActive != 0)
                {
                    TheFW.logInfo(this, "{0} Direkt-Scan Import ist aktiv!", sPrevMsg);
                    return true;
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            return false;
        }
        protected virtual bool existsEmailImportOption(string sEFachID, string sEFachDir, string sPrevMsg)
        {
            // E-mail import counts only when bImportEmail is active. An active EMail entry then
            // decides alone: "1,path" with a non-empty path means active, and "1, " means
            // inactive. Otherwise the global [accounts] section is searched for a key whose value
            // is this ID.
            string sRoot, sFileIni, sEFachFileIni, sValue;
            try
            {
                sRoot = Path.Combine(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir, "_data");
                sFileIni = Path.Combine(sRoot, "SETTINGS.INI");
                sEFachFileIni = Path.Combine(sRoot, String.Format("SETTINGS_{0}.INI", sEFachID));

                CIniFile theIni = new CIniFile(sFileIni);
                CIniFile theEFachIni = new CIniFile(sEFachFileIni);

                string sSection = "E-Fach";
                string sDummy = theEFachIni.readValue(sSection, "bImportEmail", "0,");
                sValue = sDummy;
                if (false == isOptionActive(sDummy)) return false;

                sDummy = theEFachIni.readValue(sSection, "EMail", "0, ");
                if (isOptionActive(sDummy))
                {
                    // Takes the text after the first comma, trimmed; for "1, " this yields an
                    // empty path, so the import counts as inactive.
                    if (false == string.IsNullOrEmpty(sDummy.Substring(sDummy.IndexOf(",") + 1).Trim()))
                    {
                        TheFW.logInfo(this, "{0} Outlook-Import ist aktiv!", sPrevMsg);
                        return true;
                    }
                    else
                    {
                        TheFW.logInfo(this, "{0} Outlook-Import wurde als inaktiv angenommen, da kein Pfad angegeben ist!", sPrevMsg);
                        return false;
                    }
                }

                // If the section is missing or empty, the method falls through to the final return
                // false.
                string[] ls = theIni.readSection("accounts");
                if (null != ls && ls.Length > 0)
                {
                    foreach (string sKey in ls)
                    {
                        string sValueMail = theIni.readValue("accounts", sKey, "xxx");
                        if (sValueMail == sEFachID)
                        {
                            TheFW.logInfo(this, "{0} Pop3-Import ist aktiv und es sind Mailkonto-Zuordnungen vorhanden!", sPrevMsg);
                            return true;
                        }
                    }

                    TheFW.logInfo(this, "{0} Pop3-Import ist aktiv, aber es sind keine Mailkonto-Zuordnungen vorhanden!", sPrevMsg);
                    return false;
                }                
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
            return false;
        }

        /// <summary>
        /// Every event carries the source name "EPFCleaner", the message and the current
        /// _iProgress; the framework posts it to OnProgress with null as the second argument.
        /// </summary>
        protected virtual void postEvent(string sMsg)        
        {
            CEventGenericDefs.TEventArgsOnProgress args = new CEventGenericDefs.TEventArgsOnProgress
                                                                ("EPFCleaner", sMsg, _iProgress, false);
            TheFW.postEvent(OnProgress, null, args);
        }
        // grabbt alle vorhandenen EPF-Ordner ein und legt diese in der Liste _dicFoundEFachDir ab
        protected void grabExistingEFachDirs()
        {
            try
            {
                // Only the first call on an instance loads the mask file and fills the folder map;
                // later calls, such as a second start on the same object, reuse that earlier map.
                if (null != _theMaskenDatei) return;
                _theMaskenDatei = TheFW.theSelvoLioEnv.getEFachMaskenDatei();

                string sRootDir = CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir;
                // Folder 00 is recreated when missing; a failure to create it is logged, and the
                // grab continues.
                string sEFach00Dir = Path.Combine(sRootDir, @"00");
                if( false == Directory.Exists(sEFach00Dir))
                {
                    TheFW.logInfo(this, "Das EFach-Ordner 00 wurde menuell gelöscht! und wird nun automatisch angelegt!");
                    try
                    {
                        Directory.CreateDirectory(sEFach00Dir);
                    }
                    catch(Exception e)
                    {
                        TheFW.logErr(this, e);
                    }
                }

                CFileGrabber theFG = new CFileGrabber();
                theFG.TheDirectory = sRootDir;
                theFG.TheGrabPattern = "*.*";
                // The filter keeps paths ending in a backslash followed by exactly two digits, so
                // it matches folders 00 to 99 but not names like "100" or "0a".
                theFG.TheRegexFilter = @".*(\\[0-9]{1,1}[0-9]{1,1})$";
                theFG.startGrabDir();
                foreach (string sDir in theFG)
                {
                    // For such names, GetFileNameWithoutExtension returns the two digits, which
                    // become the E-Fach ID.
                    string sEFachID = Path.GetFileNameWithoutExtension(sDir);
                    _dicFoundEFachDir.Add(sEFachID, sDir);
                }
            }
            catch (Exception e)
            {
                TheFW.logErr(this, e);
            }
        }

        /// <summary>
        /// Parses the number before the first comma: "1,path" is active, while "0," and "abc," are
        /// inactive. A value without a comma makes Substring throw, and the calling methods catch
        /// and log that.
        /// </summary>
        protected bool isOptionActive(string sIniValue)
        {
            if (String.IsNullOrEmpty(sIniValue)) return false;

            int iOption = 0;
            int.TryParse(sIniValue.Substring(0, sIniValue.IndexOf(",")), out iOption);
            return iOption != 0;
        }

    }
}
