/*
 * Holds an attachment list and two option flags for a dialog, and tells bound views about changes
 * through PropertyChanged. The constructor copies the given list into a new observable collection,
 * so later adds or removes on the caller's list do not reach this view model.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;

namespace Selvolio.Central.EVersand
{
    public class AttachmentDialogViewModel : INotifyPropertyChanged
    {
        private ObservableCollection<Anlage> anlagenliste = new ObservableCollection<Anlage>();
        private bool useSortFunction;
        private bool anlagenstempel;

        /// <summary>
        /// Throws if the given list is null, because ToList is called on it.
        /// </summary>
        public AttachmentDialogViewModel(List<Anlage> anlagenliste)
        {
            this.anlagenliste = new ObservableCollection<Anlage>(anlagenliste.ToList());
        }

        public ObservableCollection<Anlage> Anlagenliste
        {
            get
            {
                return this.anlagenliste;
            }
            set
            {
                // Compares by reference: assigning the same collection raises nothing, while a
                // different collection with equal contents still raises a notification.
                if (this.anlagenliste != value)
                {
                    this.anlagenliste = value;
                    this.OnPropertyChanged("Items");
                }
            }
        }

        public bool UseSortFunction
        {
            get
            {
                return this.useSortFunction;
            }
            set
            {
                // Unlike the collection setter, this raises a notification on every assignment,
                // even when the value is unchanged.
                this.useSortFunction = value;
                this.OnPropertyChanged("UseSortFunction");
            }
        }

        public bool Anlagenstempel
        {
            get
            {
                return this.anlagenstempel;
            }
            set
            {
                this.anlagenstempel = value;
                this.OnPropertyChanged("Anlagenstempel");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
