/*
 * Searches address records stored in flat text files and collects the matches in an observable
 * collection. LoadAsync takes files from the ADR folder under the pool path and the GOADR folder
 * under the data path and scans them in parallel. It parses each numbered record into name, street
 * and city, filters by record number or name prefix, and appends the hits sorted by number.
 * Load(int) reuses that scan for a single number by turning on the _uniqueNumber flag for the
 * length of the call. LoadAddress and LoadAddressAsync fetch one full address through a shared
 * AdressenClass instance under a lock.
 */
using Selvolio.MasterData.DataProvider.Model;
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using galvolin.common.ramain;

namespace Selvolio.MasterData.DataProvider.Service
{
    internal class AddressFileSource : IAddressService
    {
        /// <summary>
        /// Set only while Load(int) runs; it narrows the file pattern in LoadAsync to the one file
        /// named after the number's last two digits.
        /// </summary>
        private bool _uniqueNumber;
        private readonly galvolin.stm.AdressenClass _adrUtils;
        /// <summary>
        /// LoadAsync only appends to this list, so a search keeps the hits of earlier searches
        /// unless the caller clears it first, as Load(int) does.
        /// </summary>
        private RangeObservableCollection<AddressM> _resultlist;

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

        public AddressFileSource()
        {
            _adrUtils = new galvolin.stm.AdressenClass();
            _resultlist = new RangeObservableCollection<AddressM>();
        }

        #region Methoden öffentlich

        /// <summary>
        /// Runs on the caller's thread and raises LoadAsyncCompleted before it returns, also when
        /// the search text is too short and no file was read.
        /// </summary>
        public void LoadAsync(string searchText)
        {
            int searchNr = 0;
            // Non-numeric text leaves searchNr at 0, which selects matching by name below; a
            // positive value selects matching by record number.
            int.TryParse(searchText, out searchNr);
            searchText = searchText.ToLower();

            // A number of any length, or text of at least three characters, is required: "7"
            // searches but "ab" does not.
            if (searchNr > 0 || searchText.Length > 2)
            {
                // By default every file named by two characters followed by 'a' is taken; with
                // _uniqueNumber, 12345 % 100 = 45 gives the single pattern "45a".
                string fileSearchPattern = "??a";
                if (_uniqueNumber)
                    fileSearchPattern = (searchNr % 100).ToString("00") + "a";
                var fileArray = new ArrayList();
                fileArray.AddRange(Directory.GetFiles(Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "ADR"), fileSearchPattern));
                fileArray.AddRange(Directory.GetFiles(Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "GOADR"), fileSearchPattern));
                object[] files = fileArray.ToArray();
                char[] CHAR_DELIMITERS = { '<', '#', '*', '[' };
                string[] STRING_DELIMITERS = { "<", "#", "*", "[" };

                // The BlockingCollection gives the parallel file workers a thread-safe sink, and
                // it is drained only after all workers have finished.
                using (var bc = new BlockingCollection<AddressM>())
                {
                    Parallel.ForEach(files, currentFile =>
                    {
                        using (StreamReader sr = new StreamReader(currentFile.ToString(), Encoding.Default))
                        {
                            string line;
                            while ((line = sr.ReadLine()) != null)
                            {
                                // A line of one to six digits followed by '*' starts a record, and
                                // the lines after it are read in a fixed order: flag line, first
                                // name, last name, street, city.
                                if (Regex.IsMatch(line, "^[0-9]{1,6}\\*"))
                                {
                                    // A flag line that starts with <CN> in any case sends the
                                    // record's fields through cdy.abc before they are used.
                                    var isEncrypted = sr.ReadLine().ToUpper().StartsWith("<CN>");
                                    var firstname = sr.ReadLine();
                                    var lastname = sr.ReadLine();
                                    if (isEncrypted)
                                    {
                                        var decrypt = new galvolin.stm.cdy();
                                        firstname = decrypt.abc(firstname, "");
                                        lastname = decrypt.abc(lastname, "");
                                    }
                                    // A null result from RAToAnsi becomes empty, so the Contains
                                    // and StartsWith calls below can run.
                                    firstname = galvolin.common.ramain.RARuntime.Instance.RAToAnsi(firstname) ?? string.Empty;
                                    lastname = galvolin.common.ramain.RARuntime.Instance.RAToAnsi(lastname) ?? string.Empty;
                                    // Everything from the first '#' is dropped, so "Name#x"
                                    // becomes "Name".
                                    if (lastname.Contains("#"))
                                        lastname = lastname.Substring(0, lastname.IndexOf("#"));

                                    // Each name is then cut before the first of '<', '#', '*' or
                                    // '['.
                                    if (firstname.Contains(STRING_DELIMITERS, galvolin.common.ramain.StringExtensions.SearchCriterion.StartsWith))
                                        firstname = firstname.Substring(0, firstname.IndexOfAny(CHAR_DELIMITERS));
                                    if (lastname.Contains(STRING_DELIMITERS, galvolin.common.ramain.StringExtensions.SearchCriterion.StartsWith))
                                        lastname = lastname.Substring(0, lastname.IndexOfAny(CHAR_DELIMITERS));

                                    //Suppress hits
                                    if (!line.TrimEnd('*').Equals(searchText) || searchNr <= 0)
                                    {
                                        // Together with the enclosing check, a positive number
                                        // keeps only the record whose digits equal the search text
                                        // exactly, text keeps records whose first or last name
                                        // starts with it, and a negative number such as "-12"
                                        // keeps nothing. A rejected record never has its street
                                        // and city lines read here, so the outer loop then reads
                                        // them as ordinary lines.
                                        if (!firstname.ToLower().StartsWith(searchText) || searchNr != 0)
                                        {
                                            if (!lastname.ToLower().StartsWith(searchText) || searchNr != 0)
                                                continue;
                                        }
                                    }

                                    //Postal address
                                    var street = sr.ReadLine();
                                    // Street and city are read only for kept records, and they get
                                    // the same flag-dependent handling as the names.
                                    var city = sr.ReadLine();
                                    if (isEncrypted)
                                    {
                                        var decrypt = new galvolin.stm.cdy();
                                        street = decrypt.abc(street, "");
                                        city = decrypt.abc(city, "");
                                    }
                                    street = galvolin.common.ramain.RARuntime.Instance.RAToAnsi(street);
                                    city = galvolin.common.ramain.RARuntime.Instance.RAToAnsi(city);

                                    // The street is cut at the first 'û' and then at the first 'ü'
                                    // in what remains, so "Road 1ûx" becomes "Road 1".
                                    if (street.Contains('û') || street.Contains('ü'))
                                    {
                                        if (street.Contains('û'))
                                            street = street.Substring(0, street.IndexOf('û'));
                                        if (street.Contains('ü'))
                                            street = street.Substring(0, street.IndexOf('ü'));
                                    }

                                    // Number is the record line without its trailing stars;
                                    // country and zip code are always empty for file records.
                                    bc.Add(new AddressM()
                                    {
                                        Number = Convert.ToInt32(line.TrimEnd('*')),
                                        FirstName = firstname,
                                        LastName = lastname,
                                        Country = string.Empty,
                                        Zipcode = string.Empty,
                                        City = city,
                                        Street = street
                                    });
                                }
                            }
                        }
                        Console.WriteLine("Processing {0} on thread {1}", currentFile, Thread.CurrentThread.ManagedThreadId);
                    });

                    // CompleteAdding must come before GetConsumingEnumerable; without it the
                    // enumeration would wait forever for more items.
                    bc.CompleteAdding();
                    _resultlist.AddRange(bc.GetConsumingEnumerable().OrderBy(x => x.Number));
                }
            }

            //Async Event auslösen
            if (LoadAsyncCompleted != null)
                this.LoadAsyncCompleted(this, new EventArgs());
        }

        public Task<galvolin.stm.Adresse> LoadAddressAsync(string adrNo)
        {
            TaskFactory<galvolin.stm.Adresse> taskfactory = new TaskFactory<galvolin.stm.Adresse>();
            return taskfactory.StartNew(() =>
            {
                return LoadAddress(adrNo);
            });
        }

        #endregion Methoden öffentlich

        #region Methoden interface

        /// <summary>
        /// The list is cleared first so the count check sees only this search, and the method
        /// returns true only when exactly one record with this number was found.
        /// </summary>
        public bool Load(int addressNr)
        {
            _resultlist.Clear();
            // Restricts the scan to the file for the number's last two digits; the flag is reset
            // right after because ordinary searches read it too.
            _uniqueNumber = true;
            LoadAsync(addressNr.ToString());
            _uniqueNumber = false;
            return (_resultlist.Count == 1);
        }

        public galvolin.stm.Adresse LoadAddress(String adrNo)
        {
            // The lock serializes GetAdresse calls, which LoadAddressAsync can issue from several
            // tasks at once.
            lock (_adrUtils)
            {
                galvolin.stm.Adresse adr = null;
                // adr is filled through the ref argument and stays null if the call assigns
                // nothing.
                _adrUtils.GetAdresse(adrNo, ref adr, String.Empty, String.Empty, true, true);
                return adr;
            }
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

        #endregion Methoden interface
    }
}
