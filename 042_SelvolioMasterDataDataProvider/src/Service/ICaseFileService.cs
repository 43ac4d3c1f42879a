using Selvolio.MasterData.DataProvider.Model;
using galvolin.stm;
using System;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using System.Windows.Media;

namespace Selvolio.MasterData.DataProvider.Service
{
    /// <summary>
    /// Service to load and handle common
    /// function regarding casefiles
    /// </summary>
    public interface ICaseFileService
    {
        /// <summary>
        /// Event handler indicating that a async operation has completed
        /// </summary>
        event EventHandler LoadAsyncCompleted;
        /// <summary>
        /// Minimal AkteNR
        ///  </summary>
        string MinCaseFileNumber { get; set; }
        /// <summary>
        /// Maximal AkteNR
        ///  </summary>
        string MaxCaseFileNumber { get; set; }
        /// <summary>
        /// Include archived akten
        ///  </summary>
        bool IncludeArchived { get; set; }
        /// <summary>
        /// AkteNR filter: *233, 3*22, 23*4
        ///  </summary>
        string Filter { get; set; }
        /// <summary>
        /// Name of loaded Pool from datenpooldef.dat
        /// </summary>
        string PoolName { get; set; }
        /// <summary>
        /// The loaded list of Casefiles
        /// </summary>
        ObservableCollection<CaseFileM> CaseFiles
        {
            // The collection can be replaced as a whole, so bindings that hold the old reference
            // stop receiving updates.
            get; set;
        }

        /// <summary>
        /// Load CaseFile
        /// </summary>
        /// <returns></returns>
        bool Load();

        /// <summary>
        /// Load CaseFile
        /// </summary>
        /// <param name="casefileNumber"></param>
        /// <returns></returns>
        bool Load(int casefileNumber);

        /// <summary>
        /// Load CaseFile
        /// </summary>
        /// <param name="searchText"></param>
        /// <returns></returns>
        bool Load(string searchText);

        /// <summary>
        /// Load CaseFile
        /// </summary>
        /// <param name="fileNo">Casefilenumber</param>
        /// <returns></returns>
        clsAkte LoadCaseFile(string fileNo);

        /// <summary>
        /// Load CaseFile
        /// </summary>
        /// <param name="fileNo">Casefilenumber</param>
        /// <returns></returns>
        CaseFileM LoadCaseFileModel(string fileNo);

        /// <summary>
        /// Asynchronous load casefiles
        /// </summary>
        /// <returns></returns>
        void LoadAsync();

        /// <summary>
        /// Asynchronous load a single casefile
        /// </summary>
        /// <param name="casefileNumber"></param>
        /// <returns></returns>
        void LoadAsync(int casefileNumber);

        /// <summary>
        /// Asynchronous load casefile(s)
        /// </summary>
        /// <param name="casefileNumber"></param>
        /// <returns></returns>
        void LoadAsync(int[] casefileNumber);

        /// <summary>
        /// Asynchronous load casefile(s)
        /// </summary>
        /// <param name="searchText"></param>
        /// <returns></returns>
        void LoadAsync(string searchText);

        /// <summary>
        /// Asynchronous loads a single casefile
        /// </summary>
        /// <param name="fileNo">Casefilenumber</param>
        /// <returns>Task, awaitable</returns>
        Task<clsAkte> LoadCaseFileAsync(string fileNo);

        /// <summary>
        /// Asynchronous loads a single casefile
        /// </summary>
        /// <param name="fileNo">Casefilenumber</param>
        /// <returns>Task, awaitable</returns>
        Task<CaseFileM> LoadCaseFileModelAsync(string fileNo);

        /// <summary>
        /// Load current user recent casefilelist field from "raateil"
        /// </summary>
        /// <returns></returns>
        bool LoadAllRecent();

        /// <summary>
        /// Load current user recent casefilelist without parsing FDB
        /// </summary>
        /// <returns></returns>
        string[] LoadAllRecentRaw();

        /// <summary>
        /// Clear current user recent casefilelist field from "raateil"
        /// </summary>
        /// <returns></returns>
        void ClearAllRecent();

        /// <summary>
        /// Save casefile to current users recent casefile list
        /// </summary>
        /// <param name="casefile">Casefile to add to recent list</param>
        /// <returns></returns>
        bool SaveRecent(CaseFileM casefile);

        /// <summary>
        /// Save added and deleted CaseFiles to db
        /// </summary>
        /// <returns></returns>
        bool Save();

        /// <summary>
        /// Gets the SolidColorBrush representing the matching background color - depending on Aktenstatus !!!
        /// See Dortmunder Tabelle
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        SolidColorBrush CaseFileBrush(int value);

        /// <summary>
        /// Number of Mahnlauf of the casefile
        /// </summary>
        /// <param name="casefileNumber"></param>
        /// <returns></returns>
        int OPMahnstufe(string casefileNumber);
    }
}
