/*
 * Forwards address loading to one inner IAddressService, picked once in the constructor as either
 * a SQL-backed or a file-backed source. Text searches go through a 350 ms DispatcherTimer, so a
 * burst of calls ends in a single inner LoadAsync with the latest text. The inner source's
 * completion is raised again as this object's LoadAsyncCompleted, with the inner source as sender.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Threading;
using Selvolio.MasterData.DataProvider.Model;
using galvolin;
using galvolin.stm;
using System.Threading.Tasks;
using galvolin.common.ramain;
using galvolin.common.contracts;

namespace Selvolio.MasterData.DataProvider.Service
{
    public class AddressS: IAddressService
    {
        IAddressService _data;

        DispatcherTimer _dispatcherTimer;
        public event EventHandler LoadAsyncCompleted;

        public AddressS()
        {
            _dispatcherTimer = null;
            // The SQL source is used only when the runtime reports conversion state Stamm_30400;
            // otherwise the file source serves this object for its whole lifetime.
            if (RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Stamm_30400))
            {
                _data = new AddressSQLSource();
            }
            else
            {
                _data = new AddressFileSource();
            }
            _data.LoadAsyncCompleted += OnCompleted;
        }
        public bool Load()
        {
            throw new NotImplementedException();
        }

        public bool Load(int addressNr)
        {
            // Clearing first means the shared list holds only the results of this lookup.
            _data.Addresses.Clear();
            return _data.Load(addressNr);
        }

        public bool Load(string searchText)
        {
            throw new NotImplementedException();
        }

        public Adresse LoadAddress(string adrNo)
        {
            return _data.LoadAddress(adrNo);
        }

        public void LoadAsync()
        {
            throw new NotImplementedException();
        }

        public void LoadAsync(int addressNr)
        {
            throw new NotImplementedException();
        }

        public void LoadAsync(string searchText)
        {
            _data.Addresses.Clear();
            // A null searchText throws here. Blank or whitespace text skips the query and signals
            // completion at once, with the list already emptied.
            if (searchText.Trim().Length == 0)
            {
                OnCompleted(_data, new EventArgs());
                return;
            }

            // The timer is created on first use on the calling thread's dispatcher, and later
            // calls stop it so the wait restarts. For example, "Mü" at 0 ms and "Mül" at 200 ms
            // run one search for "Mül" at about 550 ms.
            if (_dispatcherTimer == null)
            {
                _dispatcherTimer = new DispatcherTimer();
                _dispatcherTimer.Tick += new EventHandler(dispatcherTimer_Tick);
                _dispatcherTimer.Interval = new TimeSpan(0, 0, 0, 0, 350);
            }
            else
            {
                _dispatcherTimer.Stop();
            }
            // Tag carries the latest text to the tick handler, which stops the timer so each
            // search runs once.
            _dispatcherTimer.Tag = searchText;
            _dispatcherTimer.Start();
        }

        public Task<Adresse> LoadAddressAsync(string adrNo)
        {
            return _data.LoadAddressAsync(adrNo);
        }

        private void dispatcherTimer_Tick(object sender, EventArgs e)
        {
            (sender as DispatcherTimer).Stop();
            _data.LoadAsync(((DispatcherTimer)sender).Tag.ToString());
        }

        private void OnCompleted(object sender, EventArgs e)
        {
            if (LoadAsyncCompleted != null)
            {
                LoadAsyncCompleted.Invoke(_data, new EventArgs());
            }
        }

        public ObservableCollection<AddressM> Addresses
        {
            get
            {
                return _data.Addresses;
            }
            set
            {
                _data.Addresses = value;
            }
        }

        public bool Save()
        {
            throw new NotImplementedException();
        }
    }
}
