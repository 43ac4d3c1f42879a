/*
 * Adds lookup by key to the list wrapper in ObjectCollectionBase. Each item supplies its own key,
 * and every key-based method scans the shared _list from the start, skips null entries and
 * compares keys with Equals. No key index is kept and adding does not check keys, so duplicate
 * keys can coexist; the first match wins.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace talrevik.central.Core.Collections
{
    [Serializable]
    [ComVisible(false)]
    [Obsolete( "moved to Selvolio.Central.dll" )]
    public abstract class KeyedObjectCollectionBase<TKey, TValue> : ObjectCollectionBase<TValue>
        where TValue : IKeyedObject<TKey>
    {
        #region Constructors and Destructor
        public KeyedObjectCollectionBase() { }

        public KeyedObjectCollectionBase( int initialCapacity ) : base( initialCapacity ) { }
        #endregion
        #region Implementation
        /// <summary>
        /// Returns default(TValue) when no item has the key, rather than throwing as a dictionary
        /// would.
        /// </summary>
        public TValue this[ TKey key ] { get { return Find( key ); } }

        public bool Exists( TKey key )
        {
            return _list.Exists(
                delegate( TValue item )
                {
                    if ( item == null ) return false;
                    return item.Key.Equals( key );
                } );
        }

        public TValue Find( TKey key )
        {
            // Any exception raised during the scan, such as Equals being called on an item whose
            // Key is null, is swallowed and reported as not found.
            try
            {
                return _list.Find(
                    delegate( TValue item )
                    {
                        if ( item == null ) return false;
                        return item.Key.Equals( key );
                    } );
            }
            catch { return default( TValue ); }
        }

        /// <summary>
        /// Returns -1 when no item matches, following List&lt;T&gt;.FindIndex.
        /// </summary>
        public int FindIndex( TKey key )
        {
            return _list.FindIndex(
                delegate( TValue item )
                {
                    if ( item == null ) return false;
                    return item.Key.Equals( key );
                } );
        }

        public TValue GetItem( TKey key )
        {
            return Find( key );
        }

        /// <summary>
        /// Scans twice, once in Exists and once through the indexer, then removes the first element
        /// equal to the found item through the base Remove, which also raises OnItemRemoved.
        /// </summary>
        public bool Remove( TKey key )
        {
            if ( Exists( key ) )
            {
                base.Remove( this[ key ] );
                return true;
            }
            else
                return false;
        }
        #endregion
    }
}
