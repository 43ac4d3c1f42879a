/*
 * Keeps a cache of file counts for each E-Fach folder in an XML file, so callers read stored
 * numbers instead of scanning folders. Only the process that holds the lock file refreshes the
 * cache. start takes the lock, then sets up a watcher that marks the cache dirty when files are
 * created or deleted in numbered folders, and a timer whose ticks run the count on a background
 * thread. A tick skips the rescan while the cache is clean and the file exists, up to a set number
 * of ticks in a row. Readers call loadEPFCounterCache, which also starts the service on another
 * thread. stop runs from Dispose, from process exit or from the finalizer; it tears all of this
 * down and releases the lock.
 */
using System;
using System.IO;
using System.Timers;
using System.Threading;
using System.Diagnostics;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using static talrevik.business.epostfach.core.DataLayer.CEPFDataConvention;
using galvolin.business.FileSystemWatcher;
using talrevik.central.global.definitions.configuration;

namespace talrevik.business.epostfach.core.Framework.Helper.EPFHelper
{
	public class CEPFCounterService : IDisposable
	{
		protected static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

		public CEPFCounterService()
		{
			string sComputerName = System.Environment.MachineName;
			string sThreadOwner = string.Format("CEPFCounterService accomplished on {0} by process: {1}",
																				sComputerName, Process.GetCurrentProcess().ProcessName);
			// The owner text names the machine and the process, so the lock info written to the
			// log shows who runs the service.
			this._theLock = new CFileLock(getEPFCounterServiceLockFile(), sThreadOwner);

			// Stopping on process exit releases the lock file even when Dispose was never called.
			AppDomain.CurrentDomain.ProcessExit += new EventHandler(CurrentDomain_ProcessExit);
		}

		~CEPFCounterService()
		{
			stop();
		}

		private void CurrentDomain_ProcessExit(object sender, EventArgs e)
		{
			stop();
		}

		//Globals and statics
		protected const int C_MaxNumber_EPFID = 100;
		protected const string C_LockFileName = "EPFCounterService.lck";
		protected const string C_CounterFileName = "EPFCounterCache.xml";

		protected const string C_INIFilename = "global.ini";
		protected const string C_INISection = "E-Postfach";
		protected const string C_INIKey_On = "EPFCounterService";
		protected const string C_INIKey_IntervallSec = "EPFCounterServiceIntervSec";
		/// <summary>
		/// With this default, _lRefreshIntervallMS starts at 60 * 1000 = 60000 ms.
		/// </summary>
		protected const long C_RefreshIntervallSec_Def = 60L;

		protected const string C_INIKey_MaxNumberOfCycleSkipped = "MaxNumberOfCycleSkipped";
		protected const int C_MaxNumberOfCycleSkipped_Def = 5;

		protected Thread _thCounting = null;
		protected object _thCountingLock = new object();

		protected static int _iInstanceCounter = 0;
		protected static Object _iInstanceCounterLock = new Object();
		protected CFileLock _theLock;
		protected static long _lRefreshIntervallMS = (long)(1000L * C_RefreshIntervallSec_Def);
		protected static bool _bEPFCounterServiceOn = true;
		//Global oder statics end...

		protected System.Timers.Timer _tmrRefreshCounter = null;
		protected object _tmrRefreshCounterLock = new object();

		protected static int _iMaxNumberOfCycleSkipped = C_MaxNumberOfCycleSkipped_Def;
		/// <summary>
		/// Counts the timer ticks in a row that skipped a rescan. It is reset to 0 whenever a
		/// rescan starts.
		/// </summary>
		protected int _iNumberOfCycleSkipped = 0;

		/// <summary>
		/// Starts as true, so the first tick always rescans.
		/// </summary>
		protected bool _bDirty = true;
		protected object _bDirtyLock = new object();

		protected FileSystemWatcherAllPlatforms _fileSystemWatcher = null;

		/// <summary>
		/// Static Constructor
		/// </summary>
		static CEPFCounterService()
		{
			// Runs once per process, so INI changes take effect only after a restart.
			CIniFile theKIniFile = new CIniFile(Path.Combine(_theFW.RAMain.RAPlatz.sPoolPath, CEPFCounterService.C_INIFilename),
																					1024);
			// The double from the INI is cast to long before the multiplication, so a fractional
			// value is cut off. For example, 2.5 gives 2 * 1000 = 2000 ms.
			_lRefreshIntervallMS = (long)theKIniFile.readValue(C_INISection, C_INIKey_IntervallSec, (double)C_RefreshIntervallSec_Def) * 1000L;
			// The service is off only when the key is exactly 0. A missing key counts as 1, which
			// means on.
			_bEPFCounterServiceOn = (0 != theKIniFile.readValue(C_INISection, C_INIKey_On, 1));
			_iMaxNumberOfCycleSkipped = theKIniFile.readValue(C_INISection, C_INIKey_MaxNumberOfCycleSkipped, C_MaxNumberOfCycleSkipped_Def);
		}

		public bool isRunning
		{
			get
			{
				lock (this._tmrRefreshCounterLock)
				{
					// The timer exists only after start took the file lock in this process, so
					// false also covers "another process owns the service".
					return this._tmrRefreshCounter != null;
				}
			}
		}

		/// <summary>
		/// Returns 0 when the cache cannot be read, for example after loadEPFCounterCache gives up
		/// and throws. The exception is logged.
		/// </summary>
		public int getFileCountContainingIn(string sEPFID, bool bCheckAccessRight)
		{
			int iRet = 0;
			_theFW.funcIn(this, "E-Fach: {0}", sEPFID);
			try
			{
				CIsoEnvelope theXMLCache = this.loadEPFCounterCache();
				iRet = this.getFileCountContainingIn(sEPFID, theXMLCache, bCheckAccessRight);
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			_theFW.funcOut(this, "E-Fach: {0}, Count: {1}", sEPFID, iRet);
			return iRet;
		}
		
		/// <summary>
		/// Sums the cached counts of every E-Fach in the cache file and returns -1 on any error. If
		/// the cache is missing or empty, the sum is 0.
		/// </summary>
		public int getWholeFileCountInEPF(bool bCheckAccessRight)
		{
			int iSum = 0, iEPFs = 0;
			_theFW.funcIn(this, "CheckAccessRight: {0}", bCheckAccessRight);
			try
			{
				CIsoEnvelope theXMLCache = this.loadEPFCounterCache();
				iEPFs = theXMLCache.TheIsoEntryValueMap.Count;
				foreach (string sEFachID in theXMLCache.TheIsoEntryValueMap.Keys)
				{
					iSum += this.getFileCountContainingIn(sEFachID, theXMLCache, bCheckAccessRight);
				}
			}
			catch (Exception ex)
			{
				iSum = -1; //Error detected
				_theFW.logErr(this, ex);
			}
			_theFW.funcOut(this, "Number Of E-Fach: {0}, Summe: {1}", iEPFs, iSum);
			return iSum;
		}

		public CIsoEnvelope loadEPFCounterCache()
		{
			//Start the thread when it does not exisit
			if (!isRunning)
			{
				this.startAsync();
			}

			CIsoEnvelope theXMLCache = new CIsoEnvelope();
		 	string sCountFile = CEPFCounterService.getEPFCounterFilepath();

			// With no cache file yet, an empty envelope is returned, so every count reads as 0.
			if (!File.Exists(sCountFile))
				return theXMLCache;

			_theFW.funcIn(this, sCountFile);
			int iRetries;
			// Tries up to 10 times, 200 ms apart (about 2 s in all), because the refreshing
			// process may be writing the file just then.
			for (iRetries = 0; iRetries < 10; iRetries++)
			{
				try
				{
					theXMLCache = new CIsoEnvelope(sCountFile);
					_theFW.funcOut(this, "Retries: {0}, Number of E-Fach: {1}", iRetries, theXMLCache.TheIsoEntryValueMap.Count);
					return theXMLCache;
				}
		 		catch (Exception ex)
		 		{
					_theFW.logErr(this, "{0}. Versuch: {1}", iRetries + 1, ex.Message);
				}
	
				System.Threading.Thread.Sleep(200);
			}

			// Success returns from inside the loop, so this is reached only after all 10 attempts
			// failed.
			if (iRetries >= 10)
			{
				throw new Exception("loadEPFCounterChace() timed out!!!");
			}

			_theFW.funcOut(this, "E-Fach: ", theXMLCache.TheIsoEntryValueMap.Count);
			return theXMLCache;
		}

		/// <summary>
		/// Uses the same up-to-10-tries scheme as the load. The break on success leaves iRetries
		/// below 10, so only exhausted attempts throw.
		/// </summary>
		internal void saveEPFCounterCache(CIsoEnvelope xmlCache)
		{
			string sCountFile = CEPFCounterService.getEPFCounterFilepath();
			_theFW.funcIn(this, sCountFile);
			int iRetries;
			for (iRetries = 0; iRetries < 10; iRetries++)
			{
				try
				{
					xmlCache.saveToFile(sCountFile);
					break;
				}
				catch (Exception ex)
				{
					_theFW.logErr(this, "{0}. Versuch: {1}", iRetries + 1, ex.Message);
				}
				
				System.Threading.Thread.Sleep(200);
			}

			if (iRetries >= 10)
			{
				throw new Exception("saveEPFCounterCache() timed out!!!");
			}

			_theFW.funcOut(this, sCountFile);
		}

		internal static string getEPFCounterServiceLockFile()
		{
			return Path.Combine(CEPFDocDirectoryDef.TheEPFDataSubDir, C_LockFileName);
		}
		
		/// <summary>
		/// The lock file and the cache file both live in the EPF data subdirectory.
		/// </summary>
		internal static string getEPFCounterFilepath()
		{
			return Path.Combine(CEPFDocDirectoryDef.TheEPFDataSubDir, C_CounterFileName);
		}

		/// <summary>
		/// Guarded by a lock because the timer thread, the watcher callbacks and the counting
		/// thread all read or write it.
		/// </summary>
		private bool isDirty
		{
			get
			{
				lock (this._bDirtyLock)
				{
					return this._bDirty;
				}
			}
			set
			{
				lock (this._bDirtyLock)
				{
					this._bDirty = value;
				}
			}
		}

		private void startAsync()
		{
			try
			{
				ThreadStart theThreadStart = new ThreadStart(start);
				Thread theThread = new Thread(theThreadStart);
				theThread.Start();
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
		}

		/// <summary>
		/// All three conditions must hold: no timer yet, the service enabled in the INI, and the
		/// file lock taken. If any one fails, nothing starts and isRunning stays false, so each
		/// later loadEPFCounterCache tries start again.
		/// </summary>
		internal void start()
		{
			lock (this._tmrRefreshCounterLock)
			{
				try
				{
					if (null == this._tmrRefreshCounter && CEPFCounterService._bEPFCounterServiceOn &&
						true == this.takeOverService())
					{

						_theFW.logInfo(this, "starting..., cycle: {0} seconds", CEPFCounterService._lRefreshIntervallMS / 1000L);
						
						// Watches the whole EPF root, including subfolders, because E-Fach folders
						// sit below it.
						this._fileSystemWatcher = new FileSystemWatcherAllPlatforms(false);
						this._fileSystemWatcher.Path = CEPFDocDirectoryDef.TheEPFRootDir;
						this._fileSystemWatcher.Filter= "*.*";
						this._fileSystemWatcher.IncludeSubdirectories = true;
						this._fileSystemWatcher.Created += new FileSystemEventHandler(this._fileSystemWatcher_CreatedOrDeleted);
						this._fileSystemWatcher.Deleted += new FileSystemEventHandler(this._fileSystemWatcher_CreatedOrDeleted);

						this._fileSystemWatcher.EnableRaisingEvents = true;

						this._tmrRefreshCounter = new System.Timers.Timer();
						this._tmrRefreshCounter.AutoReset = true;
						this._tmrRefreshCounter.Interval = (double)CEPFCounterService._lRefreshIntervallMS;
						this._tmrRefreshCounter.Elapsed += new System.Timers.ElapsedEventHandler(this._tmrRefreshCounter_Elapsed);
						this._tmrRefreshCounter.Start();

						// The handler is called directly so that the first count runs now instead
						// of one interval later. The handler ignores its arguments, so passing
						// null is fine.
						this.isDirty = true;
						this._tmrRefreshCounter_Elapsed(this, null);

						_theFW.logInfo(this, "running with cycle: {0} seconds", CEPFCounterService._lRefreshIntervallMS / 1000L);
					}
				}
				catch (Exception ex)
				{
					_theFW.logErr(this, ex);
				}
			}
		}

		internal void stop()
		{
			lock (this._tmrRefreshCounterLock)
			{
				try
				{
					if (null != this._tmrRefreshCounter)
					{
						_theFW.logInfo(this, "The service is shutting down...");

						this._fileSystemWatcher.EnableRaisingEvents = false;
						this._fileSystemWatcher.Created -= new FileSystemEventHandler(this._fileSystemWatcher_CreatedOrDeleted);
						this._fileSystemWatcher.Deleted -= new FileSystemEventHandler(this._fileSystemWatcher_CreatedOrDeleted);
						this._fileSystemWatcher.Dispose();
						this._fileSystemWatcher = null;

						this._tmrRefreshCounter.Elapsed -= new System.Timers.ElapsedEventHandler(this._tmrRefreshCounter_Elapsed);
						this._tmrRefreshCounter.Stop();
						this._tmrRefreshCounter = null;

						// The counting thread is aborted so that a scan still running does not go
						// on writing the cache after shutdown.
						if (null != this._thCounting)
						{
							try
							{
								this._thCounting.Abort();
							}
							catch (Exception)
							{
							}
						}

						_theFW.logInfo(this, "The service is down.");
					}
				}
				catch (Exception ex)
				{
					_theFW.logErr(this, ex);
				}
				finally
				{
					// The lock is released in every case, even when no timer was running in this
					// instance.
					this.releaseService();
					this._tmrRefreshCounter = null;
				}
			}
		}

		/// <summary>
		/// Returns true when this instance already holds the lock or just took it. On an exception
		/// it logs and returns false.
		/// </summary>
		private bool takeOverService()
		{
			_theFW.funcIn(this);
			try
			{
				//Check if locked once before
				if (true == this._theLock.IsLocked)
					return true;

				//Get File Lock
				if (true == this._theLock.lockFile())
				{
					_theFW.logInfo(this, this._theLock.LockInfoText);
					return true;
				}
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			finally
			{
				_theFW.funcOut(this);
			}
			return false;
		}

		private void releaseService()
		{
			_theFW.funcIn(this);
			try
			{
				this._theLock.unlockFile();
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			_theFW.funcOut(this);
		}

		/// <summary>
		/// Runs on the counting thread. isDirty is cleared only when getWholeFileCountInEPFByNow
		/// returns without throwing.
		/// </summary>
		private void refreshCounterProc()
		{
			_theFW.funcIn(this, "start refreshing...");
			try
			{
				this.getWholeFileCountInEPFByNow();
				this.isDirty = false;
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			finally
			{
				// Clearing the thread reference under its lock lets the next timer tick start a
				// new count.
				lock (this._thCountingLock)
				{
					this._thCounting = null;
				}
			}
			_theFW.funcOut(this, "refresh complete.");
		}

		private int getFileCountContainingInByNow(string sEPFID)
		{
			int iRet = 0;
			try
			{
				string sNotEPFDocRegexDef = CEPFFileNameDef.TheNotEPFDocRegexDef;
				// Walks the folder and skips names that match the not-a-document regex.
				// canAcceptFile then filters the rest.
				CFileGrabber theFileGrabber = new CFileGrabber(Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir, sEPFID),
																													"*.*",
																													string.Empty, // <- sGrabRegex
																													sNotEPFDocRegexDef);
				theFileGrabber.start();
				foreach (string s in theFileGrabber)
				{
					if (CEPFFileNameDef.canAcceptFile(s))
						iRet++;
				}
				_theFW.logInfo(this, "E-Fach: {0}, Count: {1}", sEPFID, iRet);
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			// On an exception, this returns the count reached so far, after logging the error.
			return iRet;
		}

		private int getWholeFileCountInEPFByNow()
		{
			int iSum = 0;
			CIsoEnvelope theXMLCache = new CIsoEnvelope();
			_theFW.funcIn(this);
			try
			{
				// Checks folders named "00" to "99": i = 7 gives "07". Only folders that exist get
				// an entry, so a missing folder is absent from the cache and reads as 0.
				for (int i = 0; i < C_MaxNumber_EPFID; i++)
				{
					string sEPFID = string.Format("{0:00}", i);
					if (Directory.Exists(Path.Combine(CEPFDocDirectoryDef.TheEPFRootDir, sEPFID)))
					{
						int iCount = this.getFileCountContainingInByNow(sEPFID);
						theXMLCache.setValue(sEPFID, iCount.ToString());
						iSum += iCount;
					}
				}

				// Writes a new envelope that holds only this run's entries and replaces the whole
				// cache file.
				this.saveEPFCounterCache(theXMLCache);
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}

			_theFW.funcOut(this, "Summe: {0}", iSum);
			return iSum;
		}

		/// <summary>
		/// Reads one count from an already loaded cache. If access is denied, or there is no entry,
		/// the result is 0.
		/// </summary>
		private int getFileCountContainingIn(string sEPFID, CIsoEnvelope xmlCache, bool bCheckAccessRight)
		{
			int iRet = 0;
			try
			{
				//check access right
				if (false == bCheckAccessRight ||
						true == CEPFUserAccessRights.TheCurrentUser.hasRightTo(sEPFID))
				{
					//Query from XML Cache
					iRet = xmlCache.getValue(sEPFID, 0);
				}
				else
				{
					_theFW.logInfo(this, "E-Fach: {0}, Access Denied!", sEPFID);
				}
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
			return iRet;
		}

		#region IDisposable implementation
		protected virtual void Dispose(bool disposing)
		{
			// The flag makes sure stop runs only once through Dispose. The disposing argument is
			// not used.
			if (!this.disposedValue)
			{
				this.stop();

				disposedValue = true;
			}
		}

		// Dieser Code wurde hinzugefügt, um das richtige Implementieren des einmal zuweisbaren Musters zu ermöglichen.
		public void Dispose()
		{
			Dispose(true);
		}
		#endregion
		private bool disposedValue = false;
		
		//Wird vom normalen Timer-Thread ausgeführt
		private void _tmrRefreshCounter_Elapsed(object sender, ElapsedEventArgs e)
		{
			try
			{
				lock (this._thCountingLock)
				{
					// A scan that is still running is never overlapped; this tick simply does
					// nothing.
					if (null != this._thCounting && this._thCounting.IsAlive)
					{
						return;
					}
					if (this._iNumberOfCycleSkipped < CEPFCounterService._iMaxNumberOfCycleSkipped && !this.isDirty &&
							File.Exists(CEPFCounterService.getEPFCounterFilepath()))
					{
						this._iNumberOfCycleSkipped++;
						return;
					}

					this._iNumberOfCycleSkipped = 0;
					// Dirty stays true until refreshCounterProc finishes without error. If the
					// scan throws, the next tick rescans.
					this.isDirty = true;
					this._thCounting = new Thread(new ThreadStart(this.refreshCounterProc));
					this._thCounting.Start();
				}
			}
			catch (Exception ex)
			{
				_theFW.logErr(this, ex);
			}
		}

		private void _fileSystemWatcher_CreatedOrDeleted(object sender, FileSystemEventArgs e)
		{
			try
			{
				FileInfo theFileInfo = new FileInfo(e.FullPath);
				string sDirName = string.Empty;
				// For a file, the name of its parent folder is used. For a folder, its own name is
				// used. A deleted path reads its attributes as -1, so it is treated as a file and
				// its parent's name is taken.
				if (((theFileInfo.Attributes & FileAttributes.Directory) != FileAttributes.Directory) || 
						theFileInfo.Attributes == (FileAttributes)(-1))
				{
					sDirName = theFileInfo.Directory.Name;
				}
				else
				{
					sDirName = theFileInfo.Name;
				}

				int iTest = -1;
				// Only numeric names mark the cache dirty. For example, "...\07\a.pdf" gives "07",
				// which is dirty; "...\07\sub\a.pdf" gives "sub", which is not.
				if (int.TryParse(sDirName, out iTest))
				{
					_theFW.logInfo(this, "Dirty flag will be set!");
					this.isDirty = true;
				}
			}
			catch (Exception ex)
			{
				// If the event cannot be checked, the cache is marked dirty anyway, so a change is
				// not missed.
				this.isDirty = true; //Even though an error occurred, the dirty flag will be set nevertheless!
				_theFW.logErr(this, ex);
			}
		}
	}
}
