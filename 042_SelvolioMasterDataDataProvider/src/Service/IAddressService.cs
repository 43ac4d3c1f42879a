using Selvolio.MasterData.DataProvider.Model;
using System;
using System.Collections.ObjectModel;
using System.Threading.Tasks;
using galvolin.stm;

namespace Selvolio.MasterData.DataProvider.Service
{
    /// <summary>
    /// Service to load and handle common
    /// function regarding addresses
    /// </summary>
    public interface IAddressService
    {
        /// <summary>
        /// Eventhandler indicating that a async operation has completed
        /// </summary>
        event EventHandler LoadAsyncCompleted;

        /// <summary>
        /// The loaded list of Addresses
        /// </summary>
        ObservableCollection<AddressM> Addresses
        {
            // The collection can be replaced as a whole, so observers that bind to it have to
            // handle the reference changing.
            get; set;
        }

        /// <summary>
        /// Load asynchronous an observable collection of Addresses
        /// </summary>
        /// <returns></returns>
        void LoadAsync();

        /// <summary>
        /// Load asynchronous an observable collection of addresses
        /// that matches the search string.
        /// </summary>
        /// <param name="searchText"></param>
        /// <returns></returns>
        void LoadAsync(string searchText);

        /// <summary>
        /// Load asynchronous an observable collection of addresses
        /// that has exact matches, haus, strasse, plz, ort etc.
        /// </summary>
        /// <param name="addressNr"></param>
        /// <returns></returns>
        void LoadAsync(int addressNr);

        /// <summary>
        /// Load an observable collection of addresses
        /// that has exact matches, haus, strasse, plz, ort etc.
        /// </summary>
        /// <param name="addressNr"></param>
        /// <returns></returns>
        bool Load(int addressNr);

        /// <summary>
        /// Load an observable collection of Addresses
        /// </summary>
        /// <returns></returns>
        bool Load();

        /// <summary>
        /// Load an observable collection of addresses
        /// that matches the search string.
        /// </summary>
        /// <param name="searchText"></param>
        /// <returns></returns>
        bool Load(string searchText);

        /// <summary>
        /// Asynchronous loads a single address
        /// </summary>
        /// <param name="adrNo">Addressnumber</param>
        /// <returns>Task, awaitable</returns>
        Task<Adresse> LoadAddressAsync(string adrNo);

        /// <summary>
        /// Loads a address directly without using async and tasks
        /// </summary>
        /// <param name="adrNo">Addressnumber</param>
        /// <returns>Address</returns>
        Adresse LoadAddress(string adrNo);

        /// <summary>
        /// Save added and deleted adress to db
        /// </summary>
        /// <returns></returns>
        bool Save();
    }
}
