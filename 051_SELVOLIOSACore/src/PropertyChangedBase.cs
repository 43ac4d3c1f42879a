/*
 * Base class supplying PropertyChanged. Because of CallerMemberName, a setter can call
 * NotifyPropertyChanged() with no argument and its own name is reported.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;


namespace SELVOLIO.SA.Core
{
    public abstract class PropertyChangedBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        protected void NotifyPropertyChanged([CallerMemberName]string propertyName = "")
        {
            if (this.PropertyChanged != null)
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
