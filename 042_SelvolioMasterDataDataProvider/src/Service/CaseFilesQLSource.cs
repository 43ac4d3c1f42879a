/*
 * Case-file service working on SQL Server. Free-text searches and single-file reads through
 * clsAktenroutinen follow the same paths as the file-based service, but with the SQL read mode. A
 * list of case-file numbers is instead looked up on a BackgroundWorker: OnDoWork builds a SELECT
 * against dbo.tblAkten in CaseFileView and runs it through QueryView, and OnWorkerCompleted turns
 * the rows into CaseFileM objects, adds them in one batch and raises LoadAsyncCompleted.
 * LoadCaseFileModel queries the table directly. Every direct query opens its own connection, whose
 * string GetConnectionstring derives from the runtime's pool and SQL settings.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using galvolin.common;
using galvolin.common.contracts;
using galvolin.common.globalDefinitions;
using galvolin.common.ramain;
using Selvolio.MasterData.DataProvider.Model;
using stm = galvolin.stm;
using Selvolio.MasterData.DataProvider.ServiceInternal;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Threading;

namespace Selvolio.MasterData.DataProvider.Service
{
    class CaseFilesQLSource : ICaseFileService
    {
        const string SQLCatalog = "SELVOLIO";
        /// <summary>
        /// The column order fixes the order of the object array that each row hands to the
        /// CaseFileM constructor.
        /// </summary>
        const string SELECTCLAUSE = "SELECT sAktenNummer, sAktenKurzBezeichnung, sAktenBezeichnung, sAktenSachbearbeiter, iReferat, sAktenKennzeichen, iAblageNummer, sAktennotiz FROM dbo.tblAkten";
        RangeObservableCollection<CaseFileM> _resultlist;
        internal stm.clsAktenroutinen _aktenUtils;


        ICaseFileSearcher _searcher;

        private SynchronizationContext _uiContext;
        private CancellationTokenSource _cancellationToken;

        public event EventHandler LoadAsyncCompleted;

        public string MinCaseFileNumber { get; set; }
        public string MaxCaseFileNumber { get; set; }
        public bool IncludeArchived { get; set; }
        public string PoolName { get; set; }

        public CaseFilesQLSource()
        {
            if (SynchronizationContext.Current == null)
            {
                // This installs a context when none exists, so _uiContext is set and search
                // results are posted to it.
                SyncUtil.CreateNewAndSetSyncContext();
            }
            _uiContext = SynchronizationContext.Current;
            _resultlist = new RangeObservableCollection<CaseFileM>();
            _aktenUtils = new stm.clsAktenroutinen();
            // IncludeArchived still has its default false at this point; the current value is
            // passed to each SearchIntern call instead.
            _searcher = new GroupedSortByShortNameDecorator(new StammdatenCaseFileSearcher(() => new stm.clsAktenroutinen(), IncludeArchived));
        }

        public bool LoadAllRecent()
        {
            return false;
        }

        public string[] LoadAllRecentRaw()
        {
            return new string[0];
        }

        public void ClearAllRecent()
        {
        }

        public bool SaveRecent(CaseFileM casefile)
        {
            return false;
        }

        private string _filter = string.Empty;

        public bool Load()
        {
            LoadAsync(_filter);
            return _resultlist.Count > 0;
        }

        public bool Load(int casefileNumber)
        {
            throw new NotImplementedException();
        }

        public bool Load(string searchText)
        {
            // Searches on the calling thread with the token LoadAsync last created, or null if
            // LoadAsync has not run yet.
            return SearchUtil.SearchIntern(searchText, _cancellationToken, _uiContext, _resultlist, _searcher, IncludeArchived, PoolName);
        }

        public stm.clsAkte LoadCaseFile(string fileNo)
        {
            lock (_aktenUtils)
            {
                // Whenever PoolName is set, the helper's SQL connection is closed before
                // sAlternativerPool is assigned, even when the pool has not changed. An empty
                // PoolName keeps the previous pool.
                if (!string.IsNullOrEmpty(PoolName))
                {
                    _aktenUtils.Close_SQL_Connection();
                    _aktenUtils.sAlternativerPool = PoolName;
                }
#pragma warning disable CS0618 // Typ oder Element ist veraltet
                // Unlike the file-based service, the read mode here is bolSQL_Daten.
                return _aktenUtils.getakte_net(fileNo, stm.clsAktenroutinen.raEnumlleseart.bolSQL_Daten, false);
#pragma warning restore CS0618 // Typ oder Element ist veraltet
            }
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
            // Each call uses a new BackgroundWorker. RunWorkerCompleted is raised through the
            // SynchronizationContext current at RunWorkerAsync, so OnWorkerCompleted runs on the
            // caller's UI thread when there is one.
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += OnDoWork;
            worker.RunWorkerCompleted += OnWorkerCompleted;
            worker.RunWorkerAsync(casefileNumber);
        }

        public void LoadAsync(string searchText)
        {
            var uiScheduler = TaskScheduler.FromCurrentSynchronizationContext();
            if (_cancellationToken != null)
            {
                _cancellationToken.Cancel();
            }
            _cancellationToken = new CancellationTokenSource();
            // Same cancel-and-restart pattern as the file-based service: the old token is
            // cancelled, and the event fires on the UI scheduler only when SearchIntern returns
            // true.
            Task.Factory.StartNew(() => SearchUtil.SearchIntern(searchText, _cancellationToken, _uiContext, _resultlist, _searcher, IncludeArchived, PoolName)).ContinueWith((res) =>
            {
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

        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            Type contentType = e.Argument.GetType();
            // An int[] argument goes to the number lookup; any other argument is turned into text
            // and searched as a string.
            if (contentType.IsArray && contentType.Equals(typeof(int[])))
            {
                e.Result = CaseFileView(e.Argument as int[]);
            }
            else
            {
                e.Result = CaseFileView(e.Argument.ToString());
            }
        }

        private void OnWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Result != null)
            {
                try
                {
                    // All rows are converted before AddRange, so a failure on any row adds
                    // nothing, and the exception is dropped. New rows are appended to whatever the
                    // collection already holds.
                    List<CaseFileM> list = new List<CaseFileM>();
                    var results = e.Result as DataView;
                    for (int idx = 0; idx <= results.Count - 1; idx++)
                    {
                        list.Add(new CaseFileM(results[idx].Row.ItemArray));
                    }
                    _resultlist.AddRange(list);
                }
                catch (Exception)
                { }
            }

            // The event is raised whether or not rows were added, including when the query
            // returned no rows.
            if (LoadAsyncCompleted != null)
            {
                LoadAsyncCompleted.Invoke(this, new EventArgs());
            }
        }

        private DataView CaseFileView(string searchText)
        {
            string query = SELECTCLAUSE;
            // Text matching CaseFileNumberM.PatternRegex is matched as a prefix of the case-file
            // number. Other text matches the start of sMandant, sGegner or the number with its
            // slashes removed; for example, "12/20" becomes @SearchNoSlash "1220".
            if (CaseFileNumberM.PatternRegex.IsMatch(searchText))
            {
                query += " WHERE sAktenNummer LIKE @Search + '%'";
            }
            else
            {
                query += " WHERE (sMandant LIKE @Search + '%' OR sGegner LIKE @Search + '%' OR REPLACE(sAktenNummer, '/', '') LIKE @SearchNoSlash + '%')";
            }

            int minNumber = string.IsNullOrEmpty(MinCaseFileNumber) ? 0 : CaseFileNumberM.ToNumber(MinCaseFileNumber);
            int maxNumber = string.IsNullOrEmpty(MaxCaseFileNumber) ? 0 : CaseFileNumberM.ToNumber(MaxCaseFileNumber);
            if (minNumber > 0 || maxNumber > 0)
            {
                throw new NotImplementedException("Min- u. MaxCaseFileNumber unter SQL noch nicht implementiert");
            }

            // Without IncludeArchived, only rows with iAblageNummer 0 are returned. Both WHERE
            // variants above end in a complete condition, so AND can always be appended.
            if (!IncludeArchived)
            {
                query += " AND (iAblageNummer = 0)";
            }

            if (searchText.StartsWith(SELECTCLAUSE))
            {
                query = searchText;
            }
            else if (!string.IsNullOrEmpty(searchText) && Char.IsNumber(searchText, 0))
            {
                // Text that begins with a digit is ordered by iAktenjahrgang, iLaufendeNummer and
                // yIDUnterakte; any other text falls through to the short-name order.
                query += " ORDER BY iAktenjahrgang, iLaufendeNummer, yIDUnterakte";
            }
            else
            {
                query += " ORDER BY sAktenKurzBezeichnung";
            }
            // Both parameters are always supplied, even when the chosen WHERE clause uses only
            // @Search.
            return QueryView(query,
                new SqlParameter("@Search", searchText),
                new SqlParameter("@SearchNoSlash", searchText.Replace("/", "")));
        }

        private DataView CaseFileView(int[] casefiles)
        {
            List<string> caseFilesText = new List<string>();
            foreach (var casefile in casefiles)
            {
                // Each number is converted with CaseFileNumberM.ToText, so the IN list compares
                // against sAktenNummer as text.
                caseFilesText.Add(CaseFileNumberM.ToText(casefile));
            }

            return QueryView(SELECTCLAUSE + " WHERE sAktenNummer IN ('" + string.Join("','", caseFilesText.ToArray()) + "');");
        }

        private DataView QueryView(string query, params SqlParameter[] parameters)
        {
            DataTable dataTable = new DataTable();
            // The connection is opened for this one query and disposed when the using block ends.
            // The filled DataTable stays usable, so the returned DefaultView outlives the
            // connection.
            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = GetConnectionstring();
                conn.Open();
                var da = new SqlDataAdapter(query, conn);
                da.SelectCommand.Parameters.AddRange(parameters);
                da.Fill(dataTable);
            }
            return dataTable.DefaultView;
        }

        public ObservableCollection<CaseFileM> CaseFiles
        {
            get
            {
                return _resultlist;
            }
            set
            {
                // Only a RangeObservableCollection is kept; any other value leaves the field null.
                _resultlist = value as RangeObservableCollection<CaseFileM>;
            }
        }

        private string GetConnectionstring()
        {
            // Any exception while reading the settings is swallowed and an empty string is
            // returned, which makes the later Open call fail instead.
            string connString = "";
            try
            {
                string catalog = SQLCatalog;
                // When the data path and the pool path differ (ignoring case), the pool's file
                // name without extension is appended. For example, a pool path ending in
                // "Nord.dat" gives "SELVOLIO_Nord".
                if (!RARuntime.Instance.RAPlatz.sDatPath.ToLower().Equals(RARuntime.Instance.RAPlatz.sPoolPath.ToLower()))
                {
                    catalog += "_" + Path.GetFileNameWithoutExtension(RARuntime.Instance.RAPlatz.sPoolPath);
                }

                // A non-empty PoolName overrides that. "hauptpool" or the data path itself selects
                // the base catalog, a name containing ':' is treated as a path, and any other name
                // is appended as is, so "Archiv" gives "SELVOLIO_Archiv".
                if (!string.IsNullOrEmpty(PoolName))
                {
                    if (PoolName.ToLower().Equals("hauptpool") ||
                        PoolName.ToLower().Equals(RARuntime.Instance.RAPlatz.sDatPath.ToLower()))
                    {
                        catalog = SQLCatalog;
                    }
                    else if (PoolName.Contains(":"))
                    {
                        catalog = SQLCatalog + "_" + Path.GetFileNameWithoutExtension(PoolName);
                    }
                    else
                    {
                        catalog = SQLCatalog + "_" + PoolName;
                    }
                }
                // NTAuth connects with the Windows identity through Integrated Security and empty
                // credentials; any other mode sends the configured SQL login.
                if (RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode == RASQLAuthentifizierung.NTAuth)
                {

                    connString = "Data Source=" +
                                    RARuntime.Instance.RAPlatz.sSQLServerName +
                                    ";Persist Security Info=False" +
                                    ";User ID=" +
                                    ";Password=" +
                                    ";Integrated Security=SSPI" +
                                    ";Initial Catalog=" + catalog;
                }
                else
                {
                    connString = "Persist Security Info=False" +
                                    ";User ID=" + RARuntime.Instance.RAPlatz.sSQLServerBenutzer +
                                    ";Password=" + RARuntime.Instance.RAPlatz.sSQLServerPWD +
                                    ";Initial Catalog=" + catalog +
                                    ";Data Source=" + RARuntime.Instance.RAPlatz.sSQLServerName;
                }
            }
            catch (Exception)
            { }
            return connString;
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

        public CaseFileM LoadCaseFileModel(string fileNo)
        {
            using (SqlConnection conn = new SqlConnection(GetConnectionstring()))
            {
                conn.Open();
                using (var command = new SqlCommand(SELECTCLAUSE + " WHERE sAktenNummer = @Akte", conn))
                {
                    // SqlClient accepts the parameter name without its leading @, so "Akte" binds
                    // to @Akte.
                    command.Parameters.Add(new SqlParameter("Akte", fileNo));
                    SqlDataReader reader = command.ExecuteReader();
                    // The loop returns on its first row, so at most one model is built; when there
                    // are no rows, control falls through to return null.
                    while (reader.Read())
                    {
                        object[] vals = new object[reader.FieldCount];
                        reader.GetValues(vals);
                        return new CaseFileM(vals);
                    }
                }
            }
            return null;
        }

        public Task<CaseFileM> LoadCaseFileModelAsync(string fileNo)
        {
            // Like the other wrappers, this runs on TaskScheduler.Current, which is the thread
            // pool unless the caller is inside a task with another scheduler.
            return new TaskFactory<CaseFileM>().StartNew(() =>
            {
                return LoadCaseFileModel(fileNo);
            });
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
