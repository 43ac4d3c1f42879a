using SELVOLIO.SA.Core;
using System;
using System.Collections.Generic;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Names are unique only when items are added through Add(name, value). The inherited Add,
    /// AddRange and Insert do not check names.
    /// </summary>
    [Serializable()]
    public class NameValuePairCollection : ObjectCollectionBase<NameValuePair>
    {
        public NameValuePairCollection() : base() { }
        public NameValuePairCollection(int initialCapacity) : base(initialCapacity) { }

        /// <summary>
        /// This is read-only and returns null for a missing name.
        /// </summary>
        public NameValuePair this[string name] { get { return this.Find(name); } }

        /// <summary> 
        /// Adds an object to the end of the ObjectCollectionBase 
        /// </summary> 
        public NameValuePair Add(string name, object value)
        {
            // An existing name is neither replaced nor updated. The call returns null instead of
            // throwing.
            if (!this.Exists(name))
            {
                return base.Add(new NameValuePair(name, value));
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Determines whether the ObjectCollectionBase contains the specific key.
        /// </summary>
        public bool Exists(string name)
        {
            // String == is ordinal and case-sensitive, so "Key" and "key" are different names. A
            // null name matches only an item whose name is null.
            return _list.Exists(item => item != null && item.Name == name);
        }

        /// <summary>
        /// Retrieves an item associated with the specified key
        /// </summary>
        /// <returns>If found, returns the item associated with the specified key; otherwise, returns null</returns>
        public NameValuePair Find(string name)
        {
            try
            {
                return _list.Find(item => item != null && item.Name == name);
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Determines the index of an item with the specified key in the ObjectCollectionBase.
        /// </summary>
        /// <returns>The zero-based index of the item, if found; otherwise, -1.</returns>
        public int FindIndex(string name)
        {
            return _list.FindIndex(item => item != null && item.Name == name);
        }

        /// <summary>
        /// Retrieve an item specified with the key.
        /// </summary>
        public NameValuePair GetItem(string name)
        {
            return this.Find(name);
        }

        public object GetValue(string name)
        {
            NameValuePair item = this.Find(name);
            // This returns null both for a missing name and for a stored null value. Exists tells
            // the two apart.
            return item == null ? null : item.Value;
        }

        /// <summary>
        /// Removes the element with the specified key from the ObjectCollectionBase.
        /// </summary>
        /// <returns>If the value of the key parameter is found and therefore, removed, returns true; otherwise, returns false</returns>
        public bool Remove(string name)
        {
            if (this.Exists(name))
            {
                // Only the first item with this name is removed.
                base.Remove(this[name]);
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
