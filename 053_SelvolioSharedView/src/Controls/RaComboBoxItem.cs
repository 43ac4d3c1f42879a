/*
 * Holds one display string for RaComboBox lists and raises PropertyChanged each time Text is set.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    public class RaComboBoxItem : INotifyPropertyChanged
    {
        private string _text;
        public event PropertyChangedEventHandler PropertyChanged;
               

        public string Text
        {
            get { return _text; }
            set
            {
                _text = value;
                RaisePropertyChanged("Text");
            }
        }

        internal RaComboBoxItem(string text)
        {
            this.Text = text;
        }


        private void RaisePropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Returns an empty string for both null and empty Text, so callers never get null.
        /// </summary>
        public override string ToString()
        {
            if (!string.IsNullOrEmpty(Text))
            {
                return Text;
            }

            return "";
        }

    }
}
