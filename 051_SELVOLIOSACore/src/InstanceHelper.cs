using System;
using System.Diagnostics;
using System.Threading;

namespace SELVOLIO.SA.Core
{
	/// <summary>
	/// Die Klasse InstanceHelper stellt Funktionen bereit um festzustellen, ob bereits eine
	/// andere Instanz der Anwendung läuft.
	/// </summary>
	public class InstanceHelper
	{
		/// <summary>
		/// Der vom Betriebssystem generierte Mutex der Anwendung.
		/// Bleibt für die Dauer der Anwendung bestehen.
		/// </summary>
		private static Mutex _appMutex;

		/// <summary>
		/// Flag um festzustellen, ob dies die erste Instanz der Anwendung ist.
		/// </summary>
		private static bool _isFirstInstance;

		/// <summary>
		/// Der Name der Anwendung
		/// </summary>
		private string _appUniqueKey = "";

		/// <summary>
		/// Initialisiert eine neue Instanz der InstanceHelper-Klasse.
		/// </summary>
		/// <param name="appUniqueKey">Ein einzigartiger Name der Anwendung</param>
		public InstanceHelper (string appUniqueKey) 
		{
			// An empty key is rejected as well as null, because the key starts the machine-wide
			// mutex name.
			if (string.IsNullOrEmpty(appUniqueKey)) throw new ArgumentNullException("appUniqueKey");
			_appUniqueKey = appUniqueKey;
		}

		/// <summary>
		/// Destruktor
		/// </summary>
		~InstanceHelper()
		{
			// The mutex field is static, so finalizing any one InstanceHelper closes the mutex for
			// every instance in the process.
			CleanUp();
		}

		/// <summary>
		/// Führt Arbeiten beim Beenden der Anwendung aus.
		/// </summary>
		public void CleanUp()
		{
			ReleaseMutex();
		}

		/// <summary>
		/// Gibt zurück, ob bereits eine andere Instanz der Anwendung läuft.
		/// </summary>
		/// <returns></returns>
		public bool IsOtherInstanceRunning()
		{
			try
			{
				// The mutex is created at most once per process, and later calls reuse the stored
				// flag. The user name is part of the name, so another user's instance doesn't
				// count. For example, key "App" gives "App_PreventMultiStart_<user>".
				if (_appMutex == null)
				{
					//Windows erzeugt einen systemweiten eindeutigen uui und erzeugt damit einen systemweiten Mutex 
					_appMutex = new Mutex(true,_appUniqueKey + "_PreventMultiStart_" + Environment.UserName,out _isFirstInstance);
					//wenn der Benutzer nicht berechtigt ist einen Mutex zu erzeugen dann passiert garnichts 
				}
			}
			catch 
			{ 
				//*** _isFirstInstance stays = false
			}
			// If creation threw on the first call, the flag is still false, so this reports that
			// another instance is running.
			return !_isFirstInstance;
		}
		
		/// <summary>
		/// Löscht den Mutex bei beenden der Anwendung.
		/// </summary>
		private void ReleaseMutex()
		{
			if (_appMutex != null)
			{
				_appMutex.Close();
				// After this, a later IsOtherInstanceRunning call creates the mutex anew.
				_appMutex = null;
			}
		}

		/// <summary>
		/// Aktiviert die Anwendungsinstanz die zuvor gestartet wurde
		/// </summary>
		/// <returns>true: die Instanz wurde gefunden. false: Instanz wurde nicht gefunden</returns>
		public bool TryActivateOldInstance()
		{
			bool b = false;
			try 
			{
				Process p = Process.GetCurrentProcess();//die gerade benutzte Instanz der Anwendung wird zurück gegeben
				string processName = p.ProcessName;//Name der Anwendung
				string appName = System.Environment.CommandLine.Replace(".vshost.exe",".exe");//erlaubt das debugging. 
				// Finds a process with the same name and a different id than this one.
				Process oProc = ProcessHelper.GetRunningProcess(processName,p.Id);//die alte Instanz der Anwendung
				if (oProc != null )//gibt es die alte Instanz?
				{
					b= ProcessHelper.ActivateApplicationByProcess(oProc);
				}
				else
				{
					Util.WriteLog("Main: Other instance running. Activate previous instance...Old process not found");
				}
			}
			catch (Exception ex) 
			{
				Util.WriteLog("ERROR (activate previous instance): "+ex.ToString());
			}
			// Returns false both when no other process was found and when activation threw; in
			// either case the only trace is the log.
			return b;
		}
	}
}
