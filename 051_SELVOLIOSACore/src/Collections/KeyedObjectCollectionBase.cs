using SELVOLIO.SA.Core;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Represents a collection of objects with unique key. ObjectCollectionBase class holds the objects in memory and allows them to be accessed through a common interface.
    /// </summary>
    /// <typeparam name="TKey">Specifies the type of the key of the item.</typeparam>
    /// <typeparam name="TValue">Specifies the type of the items in the collection.</typeparam>
    [Serializable]
    public abstract class KeyedObjectCollectionBase<TKey, TValue> : ObjectCollectionBase<TValue> where TValue : IKeyedObject<TKey>
    {
        /// <summary>
        /// Initializes a new instance of the KeyedObjectCollectionBase class
        /// </summary>
        public KeyedObjectCollectionBase() : base() { }

        /// <summary>
        /// Initializes a new instance of the KeyedObjectCollectionBase class with an initial capacity. 
        /// </summary>
        public KeyedObjectCollectionBase(int initialCapacity) : base(initialCapacity) { }

        /// <summary>
        /// Gets or sets the element with the specified key.
        /// </summary>
        public TValue this[TKey key]
        {
            // Reading a missing key returns default(TValue) and does not throw. Writing to a
            // missing key throws and never adds an item.
            get
            {
                return this.Find(key);
            }
            set
            {
                int index = this.FindIndex(key);
                if (index >= 0)
                    base[index] = value;
                else
                    throw new KeyNotFoundException();
            }
        }

        /// <summary>
        /// Adds an object to the end of the ObjectCollectionBase.
        /// </summary>
        public override TValue Add(TValue item)
        {
            // A null item skips the key check, and the base Add then throws ArgumentNullException.
            if (item != null && this.Exists(item.Key))
                throw new System.Exception("Key already exists.");
            return base.Add(item);
        }

        /// <summary>
        /// Adds the items of a collection to the end of the ObjectCollectionBase.
        /// </summary>
        public override void AddRange(IEnumerable<TValue> items)
        {
            // Keys are checked only against items already held. Duplicate keys within items itself
            // are not detected.
            if (items != null && items.FirstOrDefault(n => this.Exists(n.Key)) != null)
                throw new System.Exception("Key already exist.");
            base.AddRange(items);
        }

        /// <summary>
        /// Determines if the ObjectCollectionBase contains a specific key. (Alias of Exists)
        /// </summary>
        public bool ContainsKey(TKey key)
        {
            return Exists(key);
        }

        /// <summary>
        /// Inserts an item into the ObjectCollectionBase at the specified index.
        /// </summary>
        public override void Insert(int index, TValue item)
        {
            if (item != null && this.Exists(item.Key))
                throw new System.Exception("Key already exists.");
            base.Insert(index, item);
        }

        /// <summary>
        /// Determines whether the ObjectCollectionBase contains the specific key.
        /// </summary>
        public bool Exists(TKey key)
        {
            // Keys are compared with the stored key's Equals, and null entries are skipped. The
            // same predicate is used by Find, FindIndex and TryGetValue.
            return _list.Exists(item => item != null && item.Key.Equals(key));
        }

        /// <summary>
        /// Retrieves an item associated with the specified key
        /// </summary>
        /// <returns>If found, returns the item associated with the specified key; otherwise, returns null</returns>
        public TValue Find(TKey key)
        {
            try
            {
                // Any exception raised while matching keys is swallowed, and the key is reported
                // as not found.
                return _list.Find(item => item != null && item.Key.Equals(key));
            }
            catch
            {
                return default(TValue);
            }
        }

        /// <summary>
        /// Determines the index of an item with the specified key in the ObjectCollectionBase.
        /// </summary>
        /// <returns>The zero-based index of the item, if found; otherwise, -1.</returns>
        public int FindIndex(TKey key)
        {
            return _list.FindIndex(item => item != null && item.Key.Equals(key));
        }

        /// <summary>
        /// Retrieve an item specified with the key.
        /// </summary>
        public TValue GetItem(TKey key)
        {
            return this.Find(key);
        }

        /// <summary>
        /// Gets the keys in the ObjectCollectionBase.
        /// </summary>
        public ICollection<TKey> Keys
        {
            get
            {
                // This returns a new list on every call, so changing it does not affect the
                // collection.
                return (from n in _list select n.Key).ToList();
            }
        }

        /// <summary>
        /// Removes the element with the specified key from the ObjectCollectionBase.
        /// </summary>
        /// <returns>If the value of the key parameter is found and therefore, removed, returns true; otherwise, returns false</returns>
        public bool Remove(TKey key)
        {
            // Only the first item with a matching key is removed. The removal goes through the
            // base Remove, so OnItemRemoved runs.
            if (Exists(key))
            {
                base.Remove(this[key]);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the element with the specified key.
        /// </summary>
        /// <returns>True if an item is found in the list; otherwise, false</returns>
        public bool TryGetValue(TKey key, out TValue value)
        {
            bool result = false;
            value = default(TValue);

            try
            {
                value = _list.Find(item => item != null && item.Key.Equals(key));
                // The result is false both when no item matches and when matching throws. In both
                // cases value is default(TValue).
                result = value != null;
            }
            catch { }

            return result;
        }

        /// <summary>
        /// Gets all the items in the ObjectCollectionBase.
        /// </summary>
        public ICollection<TValue> Values
        {
            // This returns the internal list itself. Changes made through it bypass the
            // duplicate-key check and the change hooks.
            get { return _list; }
        }
    }
}
