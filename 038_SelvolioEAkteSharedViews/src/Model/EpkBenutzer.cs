/*
 * Bindable user entry with an ID, list text, display name and a selection flag. Each setter skips
 * unchanged values and otherwise raises a change notification through the MVVM Light base class.
 */
using GalaSoft.MvvmLight;
using System.Linq.Expressions;

namespace Selvolio.EAkte.Shared.Views.Model
{
    public class EpkBenutzer : ViewModelBase
    {
        private string _id;
        private string _text;
        private bool _isSelected;
        private string _name;

        /// <summary>
        /// Leaves Name null; both constructors assign through the setters, which raise
        /// notifications before anything can have subscribed.
        /// </summary>
        public EpkBenutzer(string id, string text)
        {
            ID = id;
            Text = text;
        }

        public EpkBenutzer(string id, string text, string name)
        {
            ID = id;
            Text = text;
            Name = name;
        }

        public string ID
        {
            get { return _id; }

            set
            {
                // String equality is ordinal and case-sensitive, so "a" and "A" count as different
                // IDs and the change is raised.
                if (value == _id) return;

                _id = value;
                RaisePropertyChanged(() => ID);
            }
        }
        public string Text
        {
            get { return _text; }

            set
            {
                if (value == _text) return;

                _text = value;
                RaisePropertyChanged(() => Text);
            }
        }
        public bool IsSelected
        {
            get { return _isSelected; }

            set
            {
                if (value == _isSelected) return;

                _isSelected = value;
                this.RaisePropertyChanged(() => IsSelected);
            }
        }
        public string Name
        {
            get { return _name; }

            set
            {
                if (value == _name) return;

                _name = value;
                RaisePropertyChanged(() => Name);
            }
        }
    }
}
