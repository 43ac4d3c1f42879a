/*
 * Case-file service working on the file-based data. Text searches run SearchUtil.SearchIntern in a
 * thread-pool task that fills a shared RangeObservableCollection through the
 * SynchronizationContext captured at construction. A continuation on the UI scheduler then raises
 * LoadAsyncCompleted when the search reports success, and each new LoadAsync cancels the previous
 * search's token first. Single case files are read through one shared clsAktenroutinen helper
 * under a lock, and Task wrappers run the same read off the calling thread. Private helpers parse
 * fixed-position records from BinaryReaders: a short name split across two streams, a parent file
 * number and a creation date.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.IO;
using galvolin.common.globalDefinitions;
using Selvolio.MasterData.DataProvider.Model;
using stm = galvolin.stm;
using Selvolio.MasterData.DataProvider.ServiceInternal;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Threading;
using galvolin.common.ramain;
using galvolin.common;

namespace Selvolio.MasterData.DataProvider.Service
{
    class CaseFileFS : ICaseFileService
    {
        RangeObservableCollection<CaseFileM> _resultlist;
        bool _searching;
        internal stm.clsAktenroutinen _aktenUtils;
        private ArrayList _searchnumbers = new ArrayList();
        private string _filter = string.Empty;

        ICaseFileSearcher _searcher;

        private SynchronizationContext _uiContext;
        private CancellationTokenSource _cancellationToken;
        /// <summary>
        /// Bit 30 flag tested in IsValidRecord; when it is set, the remaining bits are read as an
        /// OLE Automation date number.
        /// </summary>
        const int P_CLIDDATUM = 0x4000_0000;

        public event EventHandler LoadAsyncCompleted;

        public string MinCaseFileNumber { get; set; }
        public string MaxCaseFileNumber { get; set; }
        public bool IncludeArchived { get; set; }
        public string PoolName { get; set; }

        public CaseFileFS()
        {
            // If the constructing thread has no SynchronizationContext, SyncUtil installs one, so
            // _uiContext is taken from whatever context is current afterwards and search results
            // are posted to it.
            if (SynchronizationContext.Current == null)
            {
                SyncUtil.CreateNewAndSetSyncContext();
            }
            _uiContext = SynchronizationContext.Current;
            _resultlist = new RangeObservableCollection<CaseFileM>();
            _searching = false;
            _aktenUtils = new stm.clsAktenroutinen();
            // IncludeArchived is still its default false here, because property initializers run
            // after the constructor; the current value is passed separately to every SearchIntern
            // call.
            _searcher = new GroupedSortByShortNameDecorator(new StammdatenCaseFileSearcher(()=>new stm.clsAktenroutinen(), IncludeArchived));
        }

        public bool LoadAllRecent()
        {
            return false;
        }

        public string[] LoadAllRecentRaw()
        {
            return new string[0];
        }

        public bool SaveRecent(CaseFileM casefile)
        {
            return false;
        }

        public void ClearAllRecent()
        {
        }

        public bool Load()
        {
            LoadAsync(_filter);
            return _resultlist.Count > 0;
        }

        public bool Load(int casefileNumber)
        {
            throw new NotImplementedException();
        }

        public stm.clsAkte LoadCaseFile(string fileNo)
        {
            // The lock serializes use of the single _aktenUtils, which LoadCaseFileAsync and
            // LoadCaseFileModelAsync can reach from several threads at once.
            lock (_aktenUtils)
            {
                // An empty PoolName leaves sAlternativerPool unchanged, so a pool set by an
                // earlier call stays in effect.
                if (!string.IsNullOrEmpty(PoolName))
                {
                    _aktenUtils.sAlternativerPool = PoolName;
                }
#pragma warning disable CS0618 // Typ oder Element ist veraltet
                return _aktenUtils.getakte_net(fileNo, stm.clsAktenroutinen.raEnumlleseart.bolDaten, false);
#pragma warning restore CS0618 // Typ oder Element ist veraltet
            }
        }

        public CaseFileM LoadCaseFileModel(string fileNo)
        {
            stm.clsAkte a = LoadCaseFile(fileNo);
            // A null from LoadCaseFile means no case file was read, and it is passed on as null
            // rather than as an empty model.
            if (a != null)
            {
                CaseFileM m = new CaseFileM();
                m.Assign(a);
                return m;
            }
            return null;
        }

        public Task<CaseFileM> LoadCaseFileModelAsync(string fileNo)
        {
            // A default TaskFactory schedules on TaskScheduler.Current, which is the thread pool
            // unless the caller is itself running inside a task with another scheduler.
            return new TaskFactory<CaseFileM>().StartNew(() =>
            {
                return LoadCaseFileModel(fileNo);
            });
        }

        public void LoadAsync()
        {
            throw new NotImplementedException();
        }

        public void LoadAsync(int casefileNumber)
        {
            throw new NotImplementedException();
        }

        public void LoadAsync(int[] casefileNumber)
        {
            _searchnumbers.Clear();
            foreach (var casefile in casefileNumber)
            {
                _searchnumbers.Add(CaseFileNumberM.ToText(casefile));
            }
            LoadAsync(string.Empty);
        }

        public bool Load(string searchText)
        {
            return LoadIntern(searchText, null);
        }

        private bool LoadIntern(string searchText, CancellationTokenSource cts)
        {
            return SearchUtil.SearchIntern(searchText, _cancellationToken, _uiContext, _resultlist, _searcher, IncludeArchived, PoolName);
        }

        public void LoadAsync(string searchText)
        {
            // FromCurrentSynchronizationContext throws InvalidOperationException when the calling
            // thread has no SynchronizationContext, so this must be called from such a thread,
            // usually the UI thread.
            var uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();
            // Cancelling the old source tells a still-running search to stop before a new source
            // replaces it in the field that SearchIntern receives.
            if (_cancellationToken != null)
            {
                _cancellationToken.Cancel();
            }
            _cancellationToken = new CancellationTokenSource();
            Task.Factory.StartNew(()=> SearchUtil.SearchIntern(searchText, _cancellationToken, _uiContext, _resultlist, _searcher, IncludeArchived, PoolName)).ContinueWith((res) =>
                {
                    // res.Result is SearchIntern's return value. A false result raises no event,
                    // so listeners are told only about searches that report success.
                    if (res.Result)
                    {
                        LoadAsyncCompleted?.Invoke(this, new EventArgs());
                    }
                }, uiScheduler);
        }

        public Task<stm.clsAkte> LoadCaseFileAsync(string fileNo)
        {
            return new TaskFactory<stm.clsAkte>().StartNew(() =>
            {
                return LoadCaseFile(fileNo);
            });
        }

        /// <summary>
        /// Einlesen der Aktenkurzbezeichnung
        /// </summary>
        private string ReadAktenKurzbezeichnung(BinaryReader brPr, BinaryReader brPb, int entryNr)
        {
            // Joins the 25-character first part from brPr with the optional 5-character second
            // part from brPb and trims the result; when the second part is absent, only the first
            // remains.
            string kurzBez = ReadKurzbezeichnungFirstPart(brPr);
            String aktenKurzBezeichnung = ReadKurzbezeichnungSecondPart(brPb, entryNr);
            return (kurzBez + aktenKurzBezeichnung).Trim();
        }

        /// <summary>
        /// Erste Hälfte einlesen (25 Stellen)
        /// </summary>
        private string ReadKurzbezeichnungFirstPart(BinaryReader brPr)
        {
            return RARuntime.Instance.RAToAnsi(new string(brPr.ReadChars(25))).Replace('\u0003', '\x80').Trim();
        }

        private string ReadKurzbezeichnungSecondPart(BinaryReader brPb, int entryNr)
        {
            // Entries in brPb lie 200 positions apart starting at 1, and six characters are read
            // 181 positions into an entry. For example, entryNr 2 gives index 401 and reads from
            // position 582.
            int index = (entryNr * 200) + 1;
            int offset = 181;
            brPb.BaseStream.Position = index + offset;
            // The finally returns brPb to index even when reading or conversion throws.
            try
            {
                char[] data = brPb.ReadChars(6);
                // Only a sixth character equal to 1 makes the first five count; any other value
                // yields an empty second part.
                if (data[5] == 1) // Das entspricht dem '\x01'
                {
                    string s = new string(data, 0, 5);
                    // After RAToOem, NUL characters become spaces, 'î' becomes 'ß' and trailing
                    // blanks are removed.
                    return RARuntime.Instance.RAToOem(s).Replace('\x0', ' ').Replace('î', 'ß').TrimEnd();
                }
            }
            finally
            {
                //Cursor an Stelle setzen, die der Position im Pr-Bestand entspricht
                brPb.BaseStream.Position = index;
            }
            return string.Empty;
        }

        private string getHauptakte(BinaryReader brPr, int start, string ua)
        {
            string ha = string.Empty;
            //Cursorposition merken
            long actualPosition = brPr.BaseStream.Position;
            // Reads 29 characters at start + 0x46, then restores the saved position, so it can be
            // called in the middle of reading a record.
            brPr.BaseStream.Position = start + 0x46;
            char[] buffer = brPr.ReadChars(29);
            // A result exists only when the buffer begins with (char)8. The characters after it
            // are taken up to the next (char)8 or NUL, and ua is appended only to a non-empty run;
            // for example, "\b12/20\b" with ua "a" gives "12/20a".
            if (buffer[0].Equals((char)8))
            {
                for (int i = 1; i < buffer.Length; i++)
                {
                    if (buffer[i].Equals(((char)8)) || buffer[i].Equals('\0'))
                    {
                        break;
                    }
                    ha += buffer[i].ToString();
                }
                if (ha.Length > 0)
                {
                    ha += ua;
                }
            }
            //Cursoptosition zurücksetzen
            brPr.BaseStream.Position = actualPosition;
            return ha;
        }

        private bool IsValidRecord(string value, int year, out DateTime creationdate)
        {
            // creationdate stays DateTime.MinValue, and false is returned, unless one of the two
            // decodings below produces a date.
            creationdate = DateTime.MinValue;
            int cliddatum = RARuntime.Instance.RAMakeLongFromString(value);
            // When bit 30 is set, it is removed and the rest is read as an OLE Automation date,
            // with parse or range failures swallowed. For example, 0x4000_0000 + 45000 leaves
            // 45000, read as day 45000 of that calendar.
            if ((cliddatum & P_CLIDDATUM) == P_CLIDDATUM)
            {
                cliddatum -= cliddatum & P_CLIDDATUM;
                try
                {
                    creationdate = DateTime.FromOADate(Double.Parse(cliddatum.ToString()));
                }
                catch { }
            }

            if (creationdate.Equals(DateTime.MinValue))
            {
                double day, month;
                // The fallback reads value as DDMM with the year argument and needs at least four
                // characters. "1503" with 2021 gives 15 March 2021, while "3102" passes the 1–31
                // and 1–12 checks but the DateTime constructor throws, so false is returned.
                if (double.TryParse(value.Substring(0, 2), out day) && double.TryParse(value.Substring(2, 2), out month)
                    && day > 0 && day < 32 && month > 0 && month < 13)
                {
                    try
                    {
                        creationdate = new DateTime(year, int.Parse(value.Substring(2, 2)), int.Parse(value.Substring(0, 2)));
                    }
                    catch { }
                }
            }

            return creationdate > DateTime.MinValue;
        }

        public ObservableCollection<CaseFileM> CaseFiles
        {
            get
            {
                return _resultlist;
            }
            set
            {
                // Only a RangeObservableCollection is kept; any other ObservableCollection, or
                // null, leaves the field null.
                _resultlist = value as RangeObservableCollection<CaseFileM>;
            }
        }

        public bool Save()
        {
            throw new NotImplementedException();
        }

        public string Filter
        {
            get
            {
                return _filter;
            }
            set
            {
                _filter = value;
            }
        }

        public SolidColorBrush CaseFileBrush(int value)
        {
            throw new NotImplementedException();
        }

        public int OPMahnstufe(string casefileNumber)
        {
            throw new NotImplementedException();
        }
    }
}
