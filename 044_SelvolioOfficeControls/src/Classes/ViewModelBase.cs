using System;
using System.Collections.Generic;
using System.ComponentModel;
using GalaSoft.MvvmLight.Command;

namespace Selvolio.Office.Controls.Classes
{
    /// <summary>
    /// Basisklasse für ViewModels, die die INotifyPropertyChanged-Schnittstelle implementiert.
    /// </summary>
    public abstract class ViewModelBase : INotifyPropertyChanged
    {
        /// <summary>
        /// Ereignis, das auftritt, wenn sich eine Eigenschaft ändert.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Legt den Wert einer Eigenschaft fest und löst das PropertyChanged-Ereignis aus, wenn sich der Wert ändert.
        /// </summary>
        /// <typeparam name="T">Der Typ der Eigenschaft.</typeparam>
        /// <param name="field">Das Feld, das den Wert der Eigenschaft speichert.</param>
        /// <param name="newValue">Der neue Wert der Eigenschaft.</param>
        /// <param name="propertyName">Der Name der Eigenschaft.</param>
        /// <returns>True, wenn der Wert geändert wurde, False, wenn der Wert gleich ist.</returns>
        protected bool SetProperty<T>(ref T field, T newValue, [System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
        {
            // The default equality comparer uses value equality for strings and reference equality
            // for lists and dictionaries. Setting an equal value fires no event and returns false.
            if (!EqualityComparer<T>.Default.Equals(field, newValue))
            {
                field = newValue;
                // The property name comes from CallerMemberName, so calling this method outside
                // the property setter gives the wrong name.
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
                return true;
            }
            return false;
        }
    }
}
