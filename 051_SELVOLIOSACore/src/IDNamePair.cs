/*
 * Serializable ID and name pair that raises PropertyChanged when either value really changes, so
 * bound views refresh. ToString returns the name for display in lists.
 */
using System;
using System.ComponentModel;

namespace SELVOLIO.SA.Core
{
    [System.Diagnostics.DebuggerDisplay("Name = {Name} ID = {ID})")]
    [Serializable()]
    public class IDNamePair : INotifyPropertyChanged
    {
        #region public constants
        public const string DEFAULT_NAME = "Default";
        #endregion

        #region protected fields
        protected string _id = "";
        protected string _name = "";
        #endregion

        #region constructor
        public IDNamePair()
        {
        }

        /// <summary>
        /// Given only an ID, the name becomes DEFAULT_NAME, "Default".
        /// </summary>
        public IDNamePair(string id) : this(id, DEFAULT_NAME)
        { 
        }

        public IDNamePair(string id, string name)
        {
            _id = id;
            _name = name;
        }
        #endregion

        #region events
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region protected methods
        protected void NotifyPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                // A null name is sent as the empty string, which data binding treats as a change
                // of all properties.
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName ?? ""));
            }
        }
        #endregion

        #region public properties
        public string ID
        {
            get { return _id; }
            set
            {
                // Uses ordinal string equality, so assigning the current value raises no event.
                // Constructor assignments go straight to the fields and raise none either.
                if (_id != value)
                {
                    _id = value;
                    NotifyPropertyChanged("ID");
                }
            }
        }

        public string Name
        {
            get { return _name; }
            set
            {
                if (_name != value)
                {
                    _name = value;
                    NotifyPropertyChanged("Name");
                }
            }
        }

        /// <summary>
        /// Erzeugt unabhängig von der Instanz eine neue Id.
        /// Vorsicht, evt. sind nicht alle Zeichen in Bezeichnern gültig.
        /// </summary>
        public static string CreateNewID()
        {
            // Format N gives 32 hex digits without hyphens, and the result can start with a digit.
            return Guid.NewGuid().ToString("N");
        }
        #endregion

        #region public methods
        public override string ToString()
        {
            // Returns null if Name was set to null.
            return _name;
        }
        #endregion
    }
}
