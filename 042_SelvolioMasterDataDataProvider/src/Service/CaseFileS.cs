/*
 * Serves case-file data by forwarding searches, loads, filter settings and the case-file
 * collection to a backend chosen at construction, and by re-raising that backend's load-completed
 * event. It also keeps a per-user recent-case-file list in the INI section AktenMRU. The list is
 * cached in a Hashtable that SaveRecent fills lazily through LoadAllRecentRaw and writes back by
 * deleting and rewriting the section. Recent entries are kept only when the trust check allows the
 * current user and the case file loads. Numbers of the form "n/50" are answered locally as user
 * case files, and reminder levels from the open-items list pick a highlight brush; AppUserS lists
 * users that have a data folder.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Media;
using SELVOLIO.Vertrauensstellungen.Datenhaltung;
using Selvolio.MasterData.DataProvider.Model;
using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.fib;
using galvolin.fib.OPliste;
using galvolin.stm;

namespace Selvolio.MasterData.DataProvider.Service
{
	public class CaseFileS : ICaseFileService
	{
	    /// <summary>
	    /// Backend receiving all forwarded properties and loads; set once in the constructor and
	    /// not replaced afterwards.
	    /// </summary>
	    private ICaseFileService _data;

		/// <summary>
		/// kernel32's WritePrivateProfileSection, which Mono lacks, as this class calls it (no entries):
		/// deletes the section through the runtime's WritePrivateProfileString (no key deletes the section).
		/// </summary>
		private static bool WritePrivateProfileSection(string lpAppName, string lpString, string lpFileName)
		{
			return modVariablen.WritePrivateProfileString(lpAppName, null, null, lpFileName) != 0;
		}

        public event EventHandler LoadAsyncCompleted;

	    public string MinCaseFileNumber
	    {
	        get
	        {
	            return _data.MinCaseFileNumber;
	        }
	        set
	        {
	            _data.MinCaseFileNumber = value;
	        }
	    }

	    public string MaxCaseFileNumber
	    {
	        get
	        {
	            return _data.MaxCaseFileNumber;
	        }
	        set
	        {
	            _data.MaxCaseFileNumber = value;
	        }
	    }

	    public bool IncludeArchived
	    {
	        get
	        {
	            return _data.IncludeArchived;
	        }
	        set
	        {
	            _data.IncludeArchived = value;
	        }
	    }

	    /// <summary>
	    /// Not forwarded to _data. Only TryGetAsUserCaseFile reads it, to decide whether an "n/50"
	    /// number yields a numbered case file or an empty one.
	    /// </summary>
	    public bool IncludeUserCaseFiles { get; set; }

	    public string PoolName
	    {
	        get
	        {
	            return _data.PoolName;
	        }
	        set
	        {
	            _data.PoolName = value;
	        }
	    }

		/// <summary>
		/// When false, IsCaseFileInTrustForUser allows every case file without creating the trust
		/// functions.
		/// </summary>
		private bool vertrauennstellungActive;

		/// <summary>
		/// Created on the first trust check and reused for later ones.
		/// </summary>
		private VertrauensstellungenFunktionen vertrauensstellungenFunktionen;

		public CaseFileS() : base()
        {
    	    // The trust check is active when the configured setting contains the invariant string
    	    // of items.G.
    	    vertrauennstellungActive = RARuntime.Instance.get_RADat(RARuntime.Instance.RADatCaseFiles.ersltechtefzugriff).Contains(items.G.ToString(CultureInfo.InvariantCulture));
            if (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.raqlstorage))
            {
                _data = new CaseFilesQLSource();
            }
            else
            {
                _data = new CaseFileFS();
            }
            // Every backend completion reaches listeners of this class through OnCompleted.
            _data.LoadAsyncCompleted += OnCompleted;
		}

		/// <summary>
		/// Maps case-file number to display text. It stays null until LoadAllRecentRaw first runs,
		/// which SaveRecent uses as its lazy-load signal.
		/// </summary>
		private Hashtable _htRecent;

		public string[] LoadAllRecentRaw()
		{
			// ItemCount defaults to 0, so a missing file or section yields an empty array.
			int itemCount = RARuntime.Instance.RAGetProfileInteger("AktenMRU", "ItemCount", 0, IniFileName);
			string[] values = new string[0];
			if (_htRecent == null)
			{
				_htRecent = new Hashtable();
			}
			_htRecent.Clear();
			Array.Resize<string>(ref values, itemCount);

			int itemsToRemove = 0;
			for (var i = 0; i < itemCount; i++)
			{
				string sKey = RARuntime.Instance.RAGetProfile("AktenMRU", "Key" + (i + 1), string.Empty, IniFileName);
				string sText = RARuntime.Instance.RAGetProfile("AktenMRU", "Text" + (i + 1), string.Empty, IniFileName);
				// Entries with an empty key or text are neither added nor counted in
				// itemsToRemove.
				if ((!string.IsNullOrEmpty(sKey)) && (!string.IsNullOrEmpty(sText)))
				{
					if (IsCaseFileInTrustForUser(sKey) && CaseFileExists(sKey))
					{
						// Keys must be unique within the section, because Hashtable.Add throws
						// ArgumentException on a repeated key and nothing here catches it.
						_htRecent.Add(sKey, sText);
					}
					else
					{
						itemsToRemove++;
					}
				}
			}
			if (itemsToRemove > 0)
			{
				// Example: ItemCount 5 with two rejected entries gives a three-slot array.
				// Rejected entries stay in the INI until a later SaveRecent rewrites the section
				// from this table.
				Array.Resize<string>(ref values, itemCount - itemsToRemove);
			}

			// Values come out in Hashtable enumeration order, not in the KeyN order of the file.
			_htRecent.Values.CopyTo(values, 0);
			return values;
		}

        private bool CaseFileExists(string key)
        {
            // Goes through LoadCaseFile, so "n/50" numbers are answered by the user-case-file path
            // rather than the backend. Existence means a non-empty sAktennummer.
            var caseFile = LoadCaseFile(key);
            return caseFile.sAktennummer != string.Empty;
        }

		/// <summary>
		/// Example: with no PoolName and user number 7, the path is the RAPlatz pool path joined
		/// with Benutzer\7\Akte.ini.
		/// </summary>
		string IniFileName { get { return System.IO.Path.Combine(string.IsNullOrEmpty(PoolName) ? RARuntime.Instance.RAPlatz.sPoolPath : PoolName, "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer + "\\Akte.ini"); } }

		bool IsCaseFileInTrustForUser(string caseFileNr)
		{
			if (!vertrauennstellungActive) return true;

			if (vertrauensstellungenFunktionen == null)
			{
				vertrauensstellungenFunktionen = new VertrauensstellungenFunktionen();
			}

	        // No trust record means the file is allowed. A record without an entry for the current
	        // user denies it. Otherwise access depends on whether that user's protected objects
	        // include SchutzObjekt.Akte.
	        var vertrauensstellung = vertrauensstellungenFunktionen?.VertrauensstellungErmitteln(caseFileNr);
            if (vertrauensstellung == null)
		        return true;

	        var data = vertrauensstellung.BenutzerBerechtigungen.Where(x => x.BenutzerNummer == RARuntime.Instance.RABenutzer.lNummer).FirstOrDefault();
	        if (data == null) return false;
	        return data.SchutzObjekte.Contains(SchutzObjekt.Akte);
        }

        public bool LoadAllRecent()
	    {
	        var itemCount = RARuntime.Instance.RAGetProfileInteger("AktenMRU", "ItemCount", 0, IniFileName);
	        var caseFileNumbers = new List<int>();

	        for (var i = 0; i < itemCount; i++)
	        {
	            var sKey = RARuntime.Instance.RAGetProfile("AktenMRU", "Key" + (i + 1), string.Empty, IniFileName);
	            // Reads only the KeyN values; the texts and _htRecent are not touched.
	            if (IsCaseFileInTrustForUser(sKey) && CaseFileExists(sKey))
	            {
	                caseFileNumbers.Add(Model.CaseFileNumberM.ToNumber(sKey));
	            }
	        }

	        // LoadAsync clears the collection first and results arrive through LoadAsyncCompleted,
	        // so true is returned before loading finishes.
	        LoadAsync(caseFileNumbers.ToArray());

	        return true;
	    }

	    /// <summary>
	    /// Löscht die Cache-Daten.
	    /// </summary>
        public void ClearAllRecent()
		{
			WritePrivateProfileSection("AktenMRU", null, IniFileName);
		}


		public bool SaveRecent(Selvolio.MasterData.DataProvider.Model.CaseFileM casefile)
		{
			// A null case file or empty Number leaves the list unchanged but still returns true.
			if (casefile != null && casefile.Number.Length > 0)
			{
				if (_htRecent == null)
				{
					LoadAllRecentRaw();
				}

				Func<CaseFileM, string> formatter = (cf) => cf.Number + " " + cf.ShortDescription;

				bool changed = false;
                var newValue = formatter(casefile);
				// The assignment to changed runs only when the key already exists, so changed
				// marks an existing entry whose text differs, and a new number goes to Add.
				// Example: stored "4711 Old" against new "4711 New" sets changed, while identical
				// text writes nothing.
				if (!_htRecent.ContainsKey(casefile.Number) || (changed = (!object.Equals(newValue, _htRecent[casefile.Number]))))
				{
					// The section is deleted before rewriting because PersistRecent renumbers from
					// 1. Entries filtered out by LoadAllRecentRaw would otherwise leave stale
					// higher KeyN/TextN pairs behind.
					ClearAllRecent();
					if (changed)
					{
                        _htRecent[casefile.Number] = newValue;
					}
					else
					{
						_htRecent.Add(casefile.Number, newValue);
					}
					PersistRecent();
				}
			}
			return true;
		}

		/// <summary>
		/// Writes Key1/Text1, Key2/Text2 and so on in enumeration order, then ItemCount as the
		/// number written, so the file matches the table.
		/// </summary>
		private void PersistRecent()
		{
			var zaehler = 0;
			foreach (DictionaryEntry item in _htRecent)
			{
				zaehler++;
                RARuntime.Instance.RAPutProfile("AktenMRU", "Key" + zaehler, item.Key.ToString(), IniFileName);
                RARuntime.Instance.RAPutProfile("AktenMRU", "Text" + zaehler, item.Value.ToString(), IniFileName);
			}
			RARuntime.Instance.RAPutProfileInteger("AktenMRU", "ItemCount", zaehler, IniFileName);

		}

		public bool Load()
		{
			return _data.Load();
		}

		public bool Load(int casefileNumber)
		{
		    throw new NotSupportedException();
		}

		public void LoadAsync(int[] casefileNumbers)
		{
		    // Clearing before forwarding keeps results of an earlier load out of the new set;
		    // Load(string) does the same.
		    _data.CaseFiles.Clear();
			_data.LoadAsync(casefileNumbers);
		}

	    public bool Load(string searchText)
	    {
	        _data.CaseFiles.Clear();

	        return _data.Load(searchText);
	    }


		public clsAkte LoadCaseFile(string fileNo)
		{
		    // A non-null user-case-file result wins. Only numbers not of the "n/50" form, or
		    // lookups that threw, reach the backend.
		    return TryGetAsUserCaseFile<clsAkte>(fileNo) ?? _data.LoadCaseFile(fileNo);
		}

		private T TryGetAsUserCaseFile<T>(string fileNr)
		{
			try
			{
				int userNr;
				if (IsUserCaseFileNr(fileNr, out userNr))
				{
				    // For an "n/50" number this never returns null. It yields a case file carrying
				    // the number, or one with no number set when user case files are excluded or
				    // the user number is unknown.
				    return (IncludeUserCaseFiles && UserNrExists(userNr)) ? InstantiateCaseFileType<T>(fileNr) : InstantiateCaseFileType<T>(null);
				}
            }
            catch (Exception)
			{
			}
			// Reached for non-user numbers and after any exception (a null number makes Trim
			// throw). This gives null for these reference types, so callers fall back to the
			// backend.
			return default(T);
		}

		T InstantiateCaseFileType<T>(string caseFileNr)
		{
			var aktenClass = new clsAkte();

			if (!string.IsNullOrEmpty(caseFileNr))
				aktenClass.sAktennummer = caseFileNr;

			// Only clsAkte and CaseFileM are built, with CaseFileM wrapping the same clsAkte
			// instance. Any other T returns default.
			if (typeof(T) == typeof(clsAkte))
			{
                return (T) (object) aktenClass;
			}
			else if (typeof(T) == typeof(CaseFileM))
			{
                return (T)(object)new CaseFileM(aktenClass);
			}
			return default(T);
		}

        bool UserNrExists(int userNr)
        {
            return RARuntime.Instance.RABenutzer.Users.Any(u => u.Benutzernummer == userNr);
        }

        bool IsUserCaseFileNr(string caseFileNr, out int userNr)
		{
		    userNr = 0;
            var trimmedNr = caseFileNr.Trim();
            // Example: " 12/50 " returns true with userNr 12. "1234/50" fails the
            // one-to-three-digit pattern and returns false with userNr still 0.
            if (trimmedNr.EndsWith("/50"))
            {
				var m = System.Text.RegularExpressions.Regex.Match(trimmedNr, @"^(\d{1,3})/50$");
				if (m.Success && m.Captures.Count > 0 && int.TryParse(m.Groups[1].Value, out userNr))
				{
				    return true;
				}
			}
			return false;
		}

	    public clsAkte LoadCaseFile(string fileNo, out bool changedInvalidSubCaseFileToMainCaseFile)
	    {
	        var caseFile = LoadCaseFile(fileNo);

            // The flag is read from the backend's _aktenUtils after LoadCaseFile returns; any
            // other backend type reports false.
            if (_data is CaseFileFS)
            {
                changedInvalidSubCaseFileToMainCaseFile = ((CaseFileFS)_data)._aktenUtils.AktenDLL_bHauptAkteStattUnterAkte;
                return caseFile;
            }

            if (_data is CaseFilesQLSource)
            {
                changedInvalidSubCaseFileToMainCaseFile = ((CaseFilesQLSource)_data)._aktenUtils.AktenDLL_bHauptAkteStattUnterAkte;
                return caseFile;
            }

            changedInvalidSubCaseFileToMainCaseFile = false;
	        return caseFile;
	    }

	    public void LoadAsync()
	    {
	        throw new NotSupportedException();
	    }

	    public void LoadAsync(int casefileNumber)
	    {
	        throw new NotSupportedException();
	    }

	    public void LoadAsync(string searchText)
	    {
	        try
	        {
	            // Errors while clearing are ignored so the search still proceeds.
	            _data.CaseFiles.Clear();
	        }
	        catch
	        {
	        }

	        // no search string, bail out:
	        if (searchText.Trim().Length == 0)
	        {
	            // Raising completion here lets listeners see an end even though the backend is
	            // never asked. A null searchText throws at the Trim above.
	            OnCompleted(_data, new EventArgs());
	            return;
	        }

	        _data.LoadAsync(searchText);
	    }

	    /// <summary>
	    /// Async loads skip the user-case-file path and go straight to the backend;
	    /// LoadCaseFileModelAsync does the same.
	    /// </summary>
	    public Task<clsAkte> LoadCaseFileAsync(string fileNo)
	    {
	        return _data.LoadCaseFileAsync(fileNo);
	    }

	    private void OnCompleted(object sender, EventArgs e)
	    {
	        // Re-raises with _data as sender and fresh EventArgs, whatever the backend passed.
	        if (LoadAsyncCompleted != null)
	            LoadAsyncCompleted(_data, new EventArgs());
	    }

	    public ObservableCollection<Model.CaseFileM> CaseFiles
	    {
	        get
	        {
	            return _data.CaseFiles;
	        }
	        set
	        {
	            _data.CaseFiles = value;
	        }
	    }

	    public bool Save()
	    {
	        throw new NotSupportedException();
	    }

	    public string Filter
	    {
	        get
	        {
	            return _data.Filter;
	        }
	        set
	        {
	            _data.Filter = value;
	        }
	    }

        public CaseFileM LoadCaseFileModel(string fileNo)
		{
		    return TryGetAsUserCaseFile<CaseFileM>(fileNo) ?? _data.LoadCaseFileModel(fileNo);
        }

	    public Task<CaseFileM> LoadCaseFileModelAsync(string fileNo)
	    {
	        return _data.LoadCaseFileModelAsync(fileNo);
	    }

	    public SolidColorBrush CaseFileBrush(int value = 0)
        {
            // Default background for levels without a colour, and for all levels when
            // ShowMahnstufe is false.
            var mahnstuffenColor = System.Windows.Media.Color.FromArgb(255, 255, 255, 208);
	        if (ShowMahnstufe)
	        {
	            // Level 1 is gold, 2 orange, 3 or 4 red. Level 0 and any other value keep the
	            // default.
	            if (value == 1)
	            {
                    mahnstuffenColor = System.Windows.Media.Colors.Gold;
				} else
				if (value == 2)
				{
                    mahnstuffenColor = System.Windows.Media.Colors.Orange;
				} else
				if (value == 3 || value == 4)
				{
                    mahnstuffenColor = System.Windows.Media.Colors.Red;
                }
	        }
            return new System.Windows.Media.SolidColorBrush(mahnstuffenColor);
	    }

		/// <summary>
		/// 2 means not read yet. ShowMahnstufe replaces it with 1 or 0 on first use, so the setting
		/// is read at most once per instance.
		/// </summary>
		int _showmahnstufe = 2;

		bool ShowMahnstufe
		{
			get
			{
				if (_showmahnstufe == 2)
					_showmahnstufe = RARuntime.Instance.get_RADat(RARuntime.Instance.RADatCaseFiles.ofaktemahnstufeanichtanzeigen).Contains(items.G.ToString(CultureInfo.InvariantCulture)) ? 1 : 0;

				return _showmahnstufe == 1;
			}
		}

		/// <summary>
		/// Last case-file number looked up, with its level; -1 until the first lookup.
		/// </summary>
		KeyValuePair<string, int> _lastchecked = new KeyValuePair<string, int>(string.Empty, -1);

		/// <summary>
		/// Liest das Mahnstufe zur Akte aus der OP-Liste.
		/// </summary>
		/// <param name="casefileNumber">Akte</param>
		/// <returns>Mahnstufe 2-4, andere Werte.</returns>
        public int OPMahnstufe(string casefileNumber)
		{
			// When levels are hidden or the number is blank, no lookup happens. The cached value
			// is returned instead: -1 before any lookup, otherwise the level of the last number
			// checked.
			if (ShowMahnstufe && casefileNumber.Trim().Length > 0)
			{
				// prevent reading the same data
				if (!casefileNumber.Equals(_lastchecked.Key))
				{
					var ofm = new OPFunktionen();
					// Only a different number triggers a new open-items query; repeating the same
					// number reuses the stored level.
					_lastchecked = new KeyValuePair<string, int>(casefileNumber, ofm.Get_HighestMSFromOP(casefileNumber));
				}
			}
			return _lastchecked.Value;
		}
	}

    /// <summary>
    /// Builds the user list in its constructor by probing user numbers 1 to 250.
    /// </summary>
    public class AppUserS : ObservableCollection<AppUserM>
    {
	    public AppUserS()
        {
            const int maxUserNrAppwide = 250;
            for (int i = 1; i <= maxUserNrAppwide; i++)
            {
                var sect = i.ToString(CultureInfo.InvariantCulture);
                // The name comes from the section named after the number in benutzer.ini under
                // sDatPath, and is empty if missing.
                var name = RARuntime.Instance.RAGetProfile(sect, "Name", string.Empty, RARuntime.Instance.RAPlatz.sDatPath + @"\benutzer\benutzer.ini");
                // A user is added only if the folder Benutzer\<n> exists under sDatPath, whether
                // or not a name was found.
                if (System.IO.Directory.Exists(System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", sect)))
                {
                    Add(new AppUserM { Number = i, Name = name });
                }
            }
        }
    }
}
