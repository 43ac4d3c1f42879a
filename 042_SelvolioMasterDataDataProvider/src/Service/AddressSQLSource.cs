/*
 * Searches the address table of a SQL Server database and fills an observable collection with the
 * matching rows. LoadAsync hands the search text to a BackgroundWorker: its work step calls
 * AddressView, and its completion step turns the returned rows into AddressM objects, appends them
 * and raises LoadAsyncCompleted. Load(int) calls AddressView directly with a number query.
 * AddressView chooses the catalog from the pool and data paths, expands court and authority
 * abbreviations into extra name patterns, and runs the query. For a separate pool catalog it also
 * adds matching rows from the base catalog before sorting, while single full addresses come from a
 * shared AdressenClass under a lock.
 */
using Selvolio.MasterData.DataProvider.Model;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace Selvolio.MasterData.DataProvider.Service
{
    internal class AddressSQLSource : IAddressService
    {
        //Konstanten
        private const string _ASCII_032 = " ";//Space

        private const string _ASCII_059 = ";"; //Semikolon

        private const String _ASCII_061 = "="; //Gleich

        /// <summary>
        /// Base catalog name; AddressView appends a pool suffix to it when the pool and data paths
        /// differ.
        /// </summary>
        private const string SQLCatalog = "SELVOLIO"; //Mandanten-Datenbank

        /// <summary>
        /// The column order here is the order of the ItemArray that each AddressM is built from,
        /// and AddressView compares incoming query text against this exact string.
        /// </summary>
        private const string SELECTCLAUSE = "SELECT iAdressNummer, sVorname, sNachname, [sLänderkennzeichen], sPLZ, sOrt, [sStraße] FROM tblAdressen";

        /// <summary>
        /// Only ever appended to; no method in this class clears it.
        /// </summary>
        private RangeObservableCollection<AddressM> _resultlist;

        private galvolin.stm.AdressenClass _adrUtils;

        #region Properties

        public ObservableCollection<AddressM> Addresses
        {
            get => _resultlist;
            // The as cast stores null when the assigned collection is not a
            // RangeObservableCollection.
            set => _resultlist = value as RangeObservableCollection<AddressM>;
        }

        #endregion Properties

        #region Events

        public event EventHandler LoadAsyncCompleted;

        #endregion Events

        #region Methoden öffentlich

        public AddressSQLSource()
        {
            _adrUtils = new galvolin.stm.AdressenClass();
            _resultlist = new RangeObservableCollection<AddressM>();
        }

        public galvolin.stm.Adresse LoadAddress(String adrNo)
        {
            // Serializes GetAdresse calls, which LoadAddressAsync may issue from several tasks at
            // once; adr stays null if the call fills nothing.
            lock (_adrUtils)
            {
                galvolin.stm.Adresse adr = null;
                _adrUtils.GetAdresse(adrNo, ref adr, String.Empty, String.Empty, true, true);
                return adr;
            }
        }

        public bool Load(int addressNr)
        {
            List<AddressM> lschInsertList = new List<AddressM>();
            // AddressView recognizes this exact query shape and runs it as given instead of
            // turning it into a name search.
            DataView rowList = AddressView(SELECTCLAUSE + " WHERE iAdressNummer = " + addressNr.ToString());

            //Adressen laden
            for (int i = 0; i <= rowList.Count - 1; i++)
            {
                lschInsertList.Add(new AddressM(rowList[i].Row.ItemArray));
            }
            _resultlist.AddRange(lschInsertList);

            // True only when the collection holds exactly one entry afterwards, and that count
            // includes entries from earlier loads because nothing clears the list here.
            return (_resultlist.Count == 1);
        }

        /// <summary>
        /// Runs LoadAddress on a new task so the caller can await the lookup.
        /// </summary>
        public Task<galvolin.stm.Adresse> LoadAddressAsync(string adrNo)
        {
            TaskFactory<galvolin.stm.Adresse> taskfactory = new TaskFactory<galvolin.stm.Adresse>();
            return taskfactory.StartNew(() =>
            {
                return LoadAddress(adrNo);
            });
        }

        public void LoadAsync(string searchText)
        {
            // The worker runs AddressView off the calling thread, and its completion handler runs
            // on the synchronization context captured by RunWorkerAsync, so the collection is
            // updated there.
            BackgroundWorker worker = new BackgroundWorker();
            worker.DoWork += new DoWorkEventHandler(OnDoWork);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnWorkerCompleted);
            worker.RunWorkerAsync(searchText);
        }

        public bool Load()
        {
            throw new NotImplementedException();
        }

        public bool Load(string searchText)
        {
            throw new NotImplementedException();
        }

        public void LoadAsync()
        {
            throw new NotImplementedException();
        }

        public void LoadAsync(int addressNr)
        {
            throw new NotImplementedException();
        }

        public bool Save()
        {
            throw new NotImplementedException();
        }

        #endregion Methoden öffentlich

        #region Methoden private

        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            // The DataView travels to OnWorkerCompleted through e.Result.
            e.Result = AddressView(e.Argument.ToString());
        }

        private void OnWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Rows go into a separate list first and are added in one AddRange call;
            // LoadAsyncCompleted is raised whether or not any rows were added.
            if (e.Result != null)
            {
                try
                {
                    List<AddressM> lschInsertList = new List<AddressM>();
                    DataView rowList = (DataView)e.Result;

                    for (int i = 0; i <= rowList.Count - 1; i++)
                    {
                        lschInsertList.Add(new AddressM(rowList[i].Row.ItemArray));
                    }
                    _resultlist.AddRange(lschInsertList);
                }
                catch (Exception)
                {
                }
            }
            if (LoadAsyncCompleted != null)
                this.LoadAsyncCompleted(this, new EventArgs());
        }

        private DataView AddressView(string searchText)
        {
            //Is the directory in the profile the same as the standard dir?
            bool SameDirectory = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.Equals(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, StringComparison.OrdinalIgnoreCase);

            string DatabaseName = SQLCatalog;
            var firmName = String.Empty;
            var specialName = String.Empty;

            Int32 adrNo = 0;
            // Non-numeric text gives adrNo 0, which leaves the number condition out of the query.
            if (!Int32.TryParse(searchText, out adrNo))
                adrNo = 0;

            //Spezialbehandlung Amtsgericht
            if (searchText.StartsWith("AG ", StringComparison.OrdinalIgnoreCase))
            {
                // Substring(2) keeps the space, so "AG Bonn" becomes "Amtsgericht Bonn" and
                // matches last names that start with that text.
                firmName = "Amtsgericht" + searchText.Substring(2);
            }
            //Spezialbehandlung Landgericht
            else if (searchText.StartsWith("LG ", StringComparison.OrdinalIgnoreCase))
            {
                firmName = "Landgericht" + searchText.Substring(2);
            }
            //Spezialbehandlung Oberlandesgericht
            else if (searchText.StartsWith("OLG ", StringComparison.OrdinalIgnoreCase))
            {
                // A bare "OLG " also searches for "Oberlandesgericht" anywhere in the last name
                // through @special.
                if (searchText.Equals("OLG ", StringComparison.OrdinalIgnoreCase))
                {
                    specialName = "Oberlandesgericht";
                }
                firmName = "Oberlandesgericht" + searchText.Substring(3);
            }
            //Spezialbehandlung Finanzamt
            else if (searchText.StartsWith("FA ", StringComparison.OrdinalIgnoreCase))
            {
                firmName = "Finanzamt" + searchText.Substring(2);
            }
            //Spezialbehandlung Staatsanwaltschaft
            else if (searchText.StartsWith("STA ", StringComparison.OrdinalIgnoreCase))
            {
                firmName = "Staatsanwaltschaft" + searchText.Substring(3);
            }
            //Spezialbehandlung Sozialgericht
            else if (searchText.StartsWith("SG ", StringComparison.OrdinalIgnoreCase))
            {
                firmName = "Sozialgericht" + searchText.Substring(2);
            }
            //Spezialbehandlung Verwaltungsgericht
            else if (searchText.StartsWith("VG ", StringComparison.OrdinalIgnoreCase))
            {
                firmName = "Verwaltungsgericht" + searchText.Substring(2);
            }
            //Spezialbehandlung Gutachterausschuss für Grundstückswerte
            else if (searchText.Equals("GFG ", StringComparison.OrdinalIgnoreCase))
            {
                // Only the exact text "GFG " triggers this branch, and unlike the other prefixes
                // nothing after it is appended.
                firmName = "Gutachterausschuss für Grundstückswerte";
            }

            //If there is a pool directory then search for the lowercase name of the folder
            if (!SameDirectory)
                DatabaseName = DatabaseName + "_" + Path.GetFileName(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath).ToLower();

            // The catalog is SELVOLIO, or SELVOLIO_ plus the lowercased last folder of the pool
            // path when the pool and data paths differ; a pool folder Office2 gives
            // SELVOLIO_office2. The using block closes the connection after both queries.
            using (SqlConnection myConnection = new SqlConnection())
            {
                myConnection.ConnectionString = GetConnectionstring(DatabaseName);
                myConnection.Open();

                string sqlString;
                // Text of exactly SELECTCLAUSE plus an integer equality on iAdressNummer, as
                // Load(int) produces, runs unchanged; any other text becomes a parameterized
                // prefix search.
                if (searchText.StartsWith(SELECTCLAUSE) && Regex.IsMatch(searchText.Substring(SELECTCLAUSE.Length), "^ WHERE iAdressNummer = -?[0-9]+$"))
                {
                    sqlString = searchText;
                }
                else
                {
                    sqlString = SELECTCLAUSE +
                                " WHERE (sVorname LIKE @search OR sNachname LIKE @search";

                    //Special search criteria
                    if (firmName.Length > 0)
                        sqlString += " OR sNachname LIKE @firm";
                    if (specialName.Length > 0)
                        sqlString += " OR sNachname LIKE @special";
                    if (adrNo > 0)
                        sqlString += " OR iAdressNummer = @adrNo";

                    // The closing parenthesis groups the OR conditions, so the range condition
                    // appended for the base catalog applies to all of them.
                    sqlString += ")";
                }

                // All four parameters are always supplied, and the query uses only those that its
                // text names.
                SqlDataAdapter adap = new SqlDataAdapter(sqlString, myConnection);
                AddSearchParameters(adap.SelectCommand, searchText, firmName, specialName, adrNo);
                DataTable tblData = new DataTable();
                adap.Fill(tblData);

                //If there is a pool directory then search also standard database
                if (!SameDirectory)
                {
                    // The same connection object is reopened on the base catalog, and the second
                    // Fill adds its rows to the same table.
                    myConnection.Close();
                    myConnection.ConnectionString = GetConnectionstring(SQLCatalog);
                    myConnection.Open();
                    if ((myConnection.State & ConnectionState.Open) == ConnectionState.Open)
                    {
                        // From the base catalog only numbers from 89002 to 199999 inclusive are
                        // added.
                        SqlDataAdapter defaultAdapter = new SqlDataAdapter(sqlString + " AND iAdressNummer > 89001 AND iAdressNummer < 200000", myConnection);
                        AddSearchParameters(defaultAdapter.SelectCommand, searchText, firmName, specialName, adrNo);
                        defaultAdapter.Fill(tblData);
                    }
                }

                // Sorting the table's DefaultView orders the rows from both catalogs together.
                tblData.DefaultView.Sort = "sNachname ASC, sVorname ASC, iAdressNummer ASC";
                return tblData.DefaultView;
            }
        }

        private static void AddSearchParameters(SqlCommand command, string searchText, string firmName, string specialName, int adrNo)
        {
            // The trailing % makes a prefix match, so "Sch" becomes "Sch%"; @special has % on both
            // sides and matches anywhere.
            command.Parameters.AddWithValue("@search", searchText + "%");
            command.Parameters.AddWithValue("@firm", firmName + "%");
            command.Parameters.AddWithValue("@special", "%" + specialName + "%");
            command.Parameters.AddWithValue("@adrNo", adrNo);
        }

        /// <summary>
        /// Builds the connection string from the workstation settings. Windows authentication adds
        /// Integrated Security=SSPI, and SQL Server authentication adds the user and password.
        /// Persist Security Info=False keeps the password out of the connection string that the
        /// open connection reports.
        /// </summary>
        private String GetConnectionstring(string Database)
        {
            String connString = string.Empty;
            try
            {
                connString = "Persist Security Info=False;";
                if (galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode == galvolin.common.contracts.RASQLAuthentifizierung.Windows)
                    connString = connString + "Integrated Security=SSPI;";
                connString = connString + "Data Source=" + galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName + ";Initial Catalog=" + Database + ";";
                if (galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode == galvolin.common.contracts.RASQLAuthentifizierung.SQLServer)
                    connString = connString + "User ID=" + galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerBenutzer + ";Password=" + galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerPWD + ";";
            }
            catch (Exception)
            {
            }
            return connString;
        }

        #endregion Methoden private
    }
}
