/*
 * Holds one DKS abbreviation entry for binding: its index, abbreviation, description and brush.
 * Each setter raises a change notification only when the value differs. sIndex and Display are
 * computed from the fields on every read.
 */
using GalaSoft.MvvmLight;
using System.Linq.Expressions;
using System.Windows.Media;

namespace Selvolio.EAkte.Shared.Views.Model
{
    public class DksKuerzelObj : ViewModelBase
    {

        private int _index;
        private Brush _farbe;
        private string _kuerzel;
        private string _bezeichnung;

        public DksKuerzelObj(int index,string kuerzel, string bezeichnung,Brush farbe )
        {
            _index = index;
            _kuerzel = kuerzel;
            _bezeichnung = bezeichnung;
            _farbe = farbe;
        }

        public string sIndex
        {
            // Pads to at least two digits: 3 becomes "03", and 12 and 123 stay as they are;
            // setting Index raises no notification for this property.
            get { return Index.ToString("D2"); }
        }
        public int Index
        {
            get { return _index; }

            set
            {
                if (value == _index) return;

                _index = value;
                RaisePropertyChanged(() => Index);
            }
        }
        public Brush Farbe
        {
            get { return _farbe; }

            set
            {
                // Brushes are compared by reference, so an equal but distinct brush instance still
                // counts as a change.
                if (value == _farbe) return;

                _farbe = value;
                RaisePropertyChanged(() => Farbe);
            }
        }

        public string Kuerzel
        {
            get { return _kuerzel; }

            set
            {
                if (value == _kuerzel) return;

                _kuerzel = value;
                RaisePropertyChanged(() => Kuerzel);
            }
        }

        public string Bezeichnung
        {
            get { return _bezeichnung; }

            set
            {
                // The check uses the untrimmed input, so with "Akte" stored, setting " Akte "
                // stores "Akte" again and still raises. A null input throws at Trim unless the
                // stored value is also null.
                if (value == _bezeichnung) return;

                _bezeichnung = value.Trim();
                RaisePropertyChanged(() => Bezeichnung);
            }
        }
        public string Display
        {
            // "AB" and "Test" give "AB Test"; changing either part raises no notification for
            // Display.
            get { return _kuerzel + " " + _bezeichnung; }
            private set { }
        }

    }
}
