using SELVOLIO.SA.Core;
using System;
using System.Collections.Generic;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Names are unique only when items are added through Add(name, value). The inherited Add,
    /// AddRange and Insert do not check names.
    /// </summary>
    public class NameValuePairCollection<TName, TValue> : ObjectCollectionBase<NameValuePair<TName, TValue>>
    {
        public NameValuePairCollection() : base() { }
        public NameValuePairCollection(int initialCapacity) : base(initialCapacity) { }

        public NameValuePair<TName, TValue> this[TName name] { get { return this.Find(name); } }

        /// <summary> 
        /// Adds an object to the end of the ObjectCollectionBase 
        /// </summary> 
        public NameValuePair<TName, TValue> Add(TName name, TValue value)
        {
            // An existing name keeps its value. The call returns null instead of throwing.
            if (!this.Exists(name))
            {
                return base.Add(new NameValuePair<TName, TValue>(name, value));
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Determines whether the ObjectCollectionBase contains the specific key.
        /// </summary>
        public bool Exists(TName name)
        {
            // Matching uses the stored name's Equals, so the equality rules of TName apply.
            // Exists, Find and FindIndex all share this rule.
            return _list.Exists(item => item != null && item.Name.Equals(name));
        }

        /// <summary>
        /// Retrieves an item associated with the specified key
        /// </summary>
        /// <returns>If found, returns the item associated with the specified key; otherwise, returns null</returns>
        public NameValuePair<TName, TValue> Find(TName name)
        {
            try
            {
                // Any exception raised while matching names is swallowed and reported as not
                // found.
                return _list.Find(item => item != null && item.Name.Equals(name));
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
        public int FindIndex(TName name)
        {
            return _list.FindIndex(item => item != null && item.Name.Equals(name));
        }

        /// <summary>
        /// Retrieve an item specified with the key.
        /// </summary>
        public NameValuePair<TName, TValue> GetItem(TName name)
        {
            return this.Find(name);
        }

        public TValue GetValue(TName name)
        {
            NameValuePair<TName, TValue> item = this.Find(name);
            // For a missing name this returns default(TValue), for example 0 for int. A stored 0
            // looks the same, so use Exists to tell them apart.
            return item == null ? default(TValue) : item.Value;
        }

        /// <summary>
        /// Removes the element with the specified key from the ObjectCollectionBase.
        /// </summary>
        /// <returns>If the value of the key parameter is found and therefore, removed, returns true; otherwise, returns false</returns>
        public bool Remove(TName name)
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
