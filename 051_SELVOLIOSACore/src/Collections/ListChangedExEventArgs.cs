/*
 * Carries the details of one ListChangedEx notification: the change type plus either a single new
 * and old item or a batch of new items, depending on which constructor built it.
 */
using System;
using System.Collections.Generic;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Custom implementation ListChanged event
    /// </summary>
    public class ListChangedExEventArgs<T> : EventArgs
    {
        /// <summary>
        /// Fields
        /// </summary>
        private ListChangedExType _listChangedType = ListChangedExType.Reset;
        /// <summary>
        /// The Reset default is always overwritten, since both constructors assign the type.
        /// </summary>
        private T _newItem = default(T);
        private T _oldItem = default(T);
        /// <summary>
        /// The single-item constructor leaves NewItems null, and the batch constructor leaves
        /// NewItem and OldItem at default(T), so readers must use the fields that match
        /// ListChangedType.
        /// </summary>
        private IEnumerable<T> _newItems = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public ListChangedExEventArgs(ListChangedExType listChangedType, T newItem, T oldItem)
        {
            this._listChangedType = listChangedType;
            this._newItem = newItem;
            this._oldItem = oldItem;
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public ListChangedExEventArgs(ListChangedExType listChangedType, IEnumerable<T> newItems)
        {
            this._listChangedType = listChangedType;
            this._newItems = newItems;
        }


        /// <summary>
        /// Properties
        /// </summary>
        public ListChangedExType ListChangedType { get { return this._listChangedType; } private set { this._listChangedType = value; } }
        public T NewItem { get { return this._newItem; } private set { this._newItem = value; } }
        public T OldItem { get { return this._oldItem; } private set { this._oldItem = value; } }
        public IEnumerable<T> NewItems { get { return this._newItems; } private set { this._newItems = value; } }
    }
}
