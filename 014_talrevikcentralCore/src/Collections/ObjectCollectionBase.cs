/*
 * Wraps a List<T> and forwards the IList<T> operations to it, calling an empty virtual On… hook
 * after each change so subclasses can react. Single-item members reject null items, while GetItem
 * turns a bad index into default(T) rather than an exception. Hooks run after the list has
 * changed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace talrevik.central.Core.Collections
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete( "moved to Selvolio.Central.dll" )]
    public abstract class ObjectCollectionBase<T> : DisposableObjectBase,
        IList<T>
    {
        /// <summary>
        /// Protected so subclasses can search it directly; changes made through it bypass the
        /// hooks.
        /// </summary>
        protected List<T> _list;

        #region Constructors and Destructor
        public ObjectCollectionBase() { _list = new List<T>(); }

        public ObjectCollectionBase( int initialCapacity ) { _list = new List<T>( initialCapacity ); }

        #endregion
        #region Implementation

        public T this[int index] { get { return _list[ index ]; }
                                     // OnItemChanged receives the new value; the replaced item is
                                     // not passed anywhere.
                                     set { _list[ index ] = value;
                                           OnItemChanged( _list[ index ] );
                                         }
                                 }

        public virtual T Add( T item )
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            _list.Add( item );
            OnItemAdded( item );
            return item;
        }
        /// <summary>
        /// Routes through the virtual Add so overrides and OnItemAdded also apply to callers
        /// holding an ICollection&lt;T&gt;.
        /// </summary>
        void ICollection<T>.Add( T item )
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            Add( item );
        }
        public virtual void AddRange( IEnumerable<T> items )
        {
            if ( items == null )
                throw new ArgumentNullException( "items" );
            // Elements are not null-checked here. The hook receives the caller's sequence itself,
            // not a copy, so a lazy sequence is enumerated again if the hook iterates it.
            _list.AddRange( items );
            OnItemsAdded( items );
        }

        /// <summary>
        /// Raises OnItemsCleared rather than OnItemsRemoved, so the removed items are not handed to
        /// any hook.
        /// </summary>
        public virtual void Clear()
        {
            _list.Clear();
            OnItemsCleared();
        }

        public virtual bool Contains( T item )
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            return _list.Contains( item );
        }

        public virtual int Count { get { return _list.Count; } }

        public virtual void CopyTo( T[] array, int arrayIndex )
        {
            if ( array == null )
                throw new ArgumentNullException( "array" );
            _list.CopyTo( array, arrayIndex );
        }

        public T GetItem( int index )
        {
            // An index outside 0..Count-1 yields default(T), e.g. GetItem(5) on a three-item list
            // returns null for reference types.
            try { return _list[ index ]; }
            catch { return default( T ); }
        }

        public int IndexOf( T item )
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            return _list.IndexOf( item );
        }

        public void Insert(int index, T item)
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            _list.Insert( index, item );
            OnItemAdded( item );
        }

        public bool IsFixedSize { get { return false; } }

        public bool IsReadOnly { get { return false; } }

        public bool Remove( T item)
        {
            if ( item == null )
                throw new ArgumentNullException( "item" );
            bool result = _list.Remove( item );
            // Called whatever the result, including when the item was not in the list and result
            // is false.
            OnItemRemoved( item );
            return result;
        }

        public void RemoveAll()
        {
            if ( _list.Count > 0 )
            {
                // The snapshot is taken before removal so OnItemsRemoved can receive the removed
                // items; an empty list raises no hook at all.
                T[] array = new T[ _list.Count ];
                _list.CopyTo( array );
                _list.RemoveAll(
                    delegate( T item )
                    {
                        return true;
                    } );
                OnItemsRemoved( new List<T>( array ) );
            }
        }

        public void RemoveAt( int index )
        {
            // Read before removal so the hook still gets the item that was at the index.
            T item = _list[ index ];
            _list.RemoveAt( index );
            OnItemRemoved( item );
        }

        public void TrimExcess() { _list.TrimExcess(); }

        public virtual void OnItemAdded( T item )
        {

        }

        public virtual void OnItemChanged( T item )
        {

        }

        public virtual void OnItemRemoved( T item )
        {

        }

        public virtual void OnItemsAdded( IEnumerable<T> items )
        {

        }

        public virtual void OnItemsCleared()
        {

        }

        public virtual void OnItemsRemoved( IEnumerable<T> items )
        {

        }
        #endregion
        #region Implement IEnumerable and IEnumerable<T>: inherited from IList<T>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return _list.GetEnumerator(); }

        IEnumerator<T> IEnumerable<T>.GetEnumerator() { return _list.GetEnumerator(); }
        #endregion

        /// <summary>
        /// Empties the list without raising OnItemsCleared or any other hook.
        /// </summary>
        protected override void OnDispose()
        {
            _list.Clear();
        }
        #region Synchronization

        /// <summary>
        /// True only when SyncRoot has been set to an ISynchronizeInvoke; any other object leaves
        /// it false.
        /// </summary>
        public bool IsSynchronized { get { return SyncRoot != null && SyncRoot is System.ComponentModel.ISynchronizeInvoke; } }

        public object SyncRoot { get; set; }
        #endregion
    }
}
