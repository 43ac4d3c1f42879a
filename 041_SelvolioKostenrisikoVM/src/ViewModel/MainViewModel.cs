/*
 * Builds three cost-sheet view models, for civil, labour and family law, each from the
 * KostensatzDaten of a newly created Kostensatz object and with the same error handler. The
 * caption and the selected sheet are change-checked properties that raise PropertyChanged through
 * NotifyPropertyChanged, so bound views refresh.
 */
namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using Selvolio.Kostenrisiko.Data;
    using Selvolio.Kostenrisiko.VM.Interface;
    using System.Collections.Generic;

    /// <summary>
    /// View model of the main window: one cost sheet per law field (the window's tabs), the sheet of the
    /// selected tab and the window's caption.
    /// </summary>
    public class MainViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        private readonly IErrorHandler _errorHandler;
        private readonly ISendToEakte _sendToEakte;
        /// <summary>
        /// The caption reads "Kostenrisiko" until something sets it.
        /// </summary>
        private string _lbMain = "Kostenrisiko";
        private KostensatzViewModel _selectedKostensatzVM;

        /// <summary> Civil, labour and family law, in the order of the tabs. </summary>
        public IList<KostensatzViewModel> KostensatzVMs { get; }

        public string LbMain
        {
            get
            {
                return _lbMain;
            }

            set
            {
                // An equal caption returns early, so no PropertyChanged event is raised for it.
                if (object.Equals(_lbMain, value))
                {
                    return;
                }

                _lbMain = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Stays null after construction; the constructor selects no sheet, so it is set from
        /// outside, for example by the view's tab binding.
        /// </summary>
        public KostensatzViewModel SelectedKostensatzVM
        {
            get
            {
                return _selectedKostensatzVM;
            }

            set
            {
                if (object.Equals(_selectedKostensatzVM, value))
                {
                    return;
                }

                _selectedKostensatzVM = value;
                NotifyPropertyChanged();
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName fills in the calling member's name, so a call from the LbMain setter
        /// raises the event for "LbMain".
        /// </summary>
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute] string name = "")
        {
            // With no subscriber the null-conditional call skips the invoke instead of throwing.
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public MainViewModel(IErrorHandler errorHandler, ISendToEakte sendToEakte)
        {
            _errorHandler = errorHandler;
            _sendToEakte = sendToEakte;

            // The list order is the tab order, civil first and family law last.
            this.KostensatzVMs = new List<KostensatzViewModel>
            {
                new KostensatzViewModel(new ZivilrechtKostensatz().KostensatzDaten, Rechtsform.Zivilrecht, errorHandler),
                new KostensatzViewModel(new ArbeitsrechtKostensatz().KostensatzDaten, Rechtsform.Arbeitsrecht, errorHandler),
                new KostensatzViewModel(new FamilienrechtKostensatz().KostensatzDaten, Rechtsform.Familienrecht, errorHandler),
            };
        }
    }
}
