using SELVOLIO.SA.Core;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Represents a strongly typed list of objects. ObjectCollectionBase class holds the objects in memory and allows them to be accessed through a common interface.
    /// </summary>
    /// <typeparam name="T">Specifies the type of the items in the collection.</typeparam>
    [Serializable, ComVisible(false)]
    public abstract class ObjectCollectionBase<T> : DisposableObjectBase, System.Collections.Generic.IList<T>
    {
        /// <summary>
        /// Derived classes search _list directly. Hooks run only when changes go through the
        /// members of this class.
        /// </summary>
        protected List<T> _list = null;

        /// <summary>
        /// Initializes a new instance of the ObjectCollectionBase class. 
        /// </summary>
        public ObjectCollectionBase() : base() { _list = new List<T>(); }

        /// <summary>
        /// Initializes a new instance of the ObjectCollectionBase class with an initial capacity. 
        /// </summary>
        public ObjectCollectionBase(int initialCapacity) { _list = new List<T>(initialCapacity); }

        /// <summary> 
        /// Gets or sets the element at the specified index. 
        /// </summary>
        public T this[int index]
        {
            get { return _list[index]; }
            // The setter accepts null, unlike Add and Insert. It raises OnItemChanged with the new
            // item, not the one replaced.
            set { _list[index] = value; OnItemChanged(_list[index]); }
        }

        /// <summary> 
        /// Adds an object to the end of the ObjectCollectionBase 
        /// </summary> 
        public virtual T Add(T item)
        {
            if (item == null) throw new ArgumentNullException("item");

            _list.Add(item);
            OnItemAdded(item);

            return item;
        }
        /// <summary>
        /// This is routed to the virtual Add so that overrides such as the duplicate-key check also
        /// apply through ICollection&lt;T&gt;.
        /// </summary>
        void System.Collections.Generic.ICollection<T>.Add(T item)
        {
            if (item == null) throw new ArgumentNullException("item");

            this.Add(item);
        }

        /// <summary>
        /// Adds the items of a collection to the end of the ObjectCollectionBase.
        /// </summary>
        public virtual void AddRange(IEnumerable<T> items)
        {
            if (items == null) throw new ArgumentNullException("items");

            // Null elements inside items are not rejected. The hook receives the same sequence, so
            // a lazy sequence is enumerated a second time.
            _list.AddRange(items);
            OnItemsAdded(items);
        }

        /// <summary>
        /// Removes all objects from the ObjectCollectionBase. 
        /// </summary>
        public virtual void Clear()
        {
            // This raises OnItemsCleared without passing the items. RemoveAll is the method that
            // reports which items were removed.
            _list.Clear();
            OnItemsCleared();
        }

        /// <summary>
        /// Determines whether an item is in the ObjectCollectionBase.
        /// </summary>
        public virtual bool Contains(T item)
        {
            // A null item throws instead of returning false.
            if (item == null) throw new ArgumentNullException("item");

            return _list.Contains(item);
        }

        /// <summary> 
        /// Gets the number of elements contained in the ObjectCollectionBase. 
        /// </summary> 
        public virtual int Count { get { return _list.Count; } }

        /// <summary>
        /// Copies the entire ObjectCollectionBase to a compatible one-dimensional array, starting at the specified index of the target array.
        /// </summary>
        public virtual void CopyTo(T[] array, int arrayIndex)
        {
            if (array == null) throw new ArgumentNullException("array");

            _list.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Retrieves the item at the specified index; returns the default value if the index is out of range.
        /// </summary>
        public virtual T GetItem(int index)
        {
            // Any out-of-range index, including a negative one, returns default(T) instead of
            // throwing.
            try
            {
                return _list[index];
            }
            catch
            {
                return default(T);
            }
        }

        /// <summary> 
        /// Searches for the specified object and returns the zero-based index of the first occurrence within ObjectCollectionBase. 
        /// </summary> 
        public virtual int IndexOf(T item)
        {
            if (item == null) throw new ArgumentNullException("item");

            return _list.IndexOf(item);
        }

        /// <summary>
        /// Inserts an element into the ObjectCollectionBase at the specified index.
        /// </summary>
        public virtual void Insert(int index, T item)
        {
            if (item == null) throw new ArgumentNullException("item");

            _list.Insert(index, item);
            OnItemAdded(item);
        }

        /// <summary>
        /// Gets a value indicating whether the ObjectCollectionBase has a fixed size.
        /// </summary>
        public bool IsFixedSize { get { return false; } }

        /// <summary>
        /// Gets a value indicating whether the ObjectCollectionBase is read-only.
        /// </summary>
        public bool IsReadOnly { get { return false; } }

        /// <summary> 
        /// Removes the first occurrence of a specific object from the ObjectCollectionBase. 
        /// </summary>
        /// <returns>If the specified item is successfully removed, returns true; otherwise, returns false</returns>
        public virtual bool Remove(T item)
        {
            if (item == null) throw new ArgumentNullException("item");

            bool result = _list.Remove(item);
            // OnItemRemoved runs even when the item was not in the list.
            OnItemRemoved(item);

            return result;
        }

        /// <summary>
        /// Removes all the elements from the ObjectCollectionBase.
        /// </summary>
        public virtual void RemoveAll()
        {
            if (_list.Count > 0)
            {
                // The items are copied before removal so OnItemsRemoved can receive them. An empty
                // list raises no hook.
                T[] items = new T[_list.Count];
                _list.CopyTo(items);
                _list.RemoveAll(item => true);

                OnItemsRemoved(new List<T>(items));
            }
        }

        /// <summary>
        /// Removes the collection item at the specified index.
        /// </summary>
        public virtual void RemoveAt(int index)
        {
            // The item is captured before removal so it can be passed to the hook.
            T item = _list[index];
            _list.RemoveAt(index);
            OnItemRemoved(item);
        }

        /// <summary>
        /// Sets the capacity to the actual number of elements in the ObjectCollectionBase, if that number is less than a threshold value.
        /// </summary>
        public void TrimExcess()
        {
            _list.TrimExcess();
        }

        /// <summary>
        /// Called after an item is added to the ObjectCollectionBase. 
        /// </summary>
        public virtual void OnItemAdded(T item)
        {
            // no-op
        }

        /// <summary>
        /// Called after an item is changed to the ObjectCollectionBase. 
        /// </summary>
        public virtual void OnItemChanged(T item)
        {
            // no-op
        }

        /// <summary>
        /// Called after an item is removed from the ObjectCollectionBase. 
        /// </summary>
        public virtual void OnItemRemoved(T item)
        {
            // no-op
        }

        /// <summary>
        /// Called after items are added to the ObjectCollectionBase. 
        /// </summary>
        public virtual void OnItemsAdded(IEnumerable<T> items)
        {
            // no-op
        }

        /// <summary>
        /// Called when all the elements of the ObjectCollectionBase have been cleared from the list. 
        /// </summary>
        public virtual void OnItemsCleared()
        {
            // no-op
        }

        /// <summary>
        /// Called after items are removed from the ObjectCollectionBase. 
        /// </summary>
        public virtual void OnItemsRemoved(IEnumerable<T> items)
        {
            // no-op
        }

        /// <summary>
        /// Enumerators come straight from List&lt;T&gt;, so changing the collection during a
        /// foreach throws InvalidOperationException.
        /// </summary>
        IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return _list.GetEnumerator();
        }

        IEnumerator<T> System.Collections.Generic.IEnumerable<T>.GetEnumerator()
        {
            return _list.GetEnumerator();
        }

        protected override void OnDispose()
        {
            // Disposal empties the list without raising any hook.
            _list.Clear();
        }

        public bool IsSynchronized
        {
            // This is true only after SyncRoot has been assigned an ISynchronizeInvoke, such as a
            // Windows Forms control. While SyncRoot is null it is false.
            get { return (this.SyncRoot != null && this.SyncRoot is ISynchronizeInvoke); }
        }

        public object SyncRoot { get; set; }
    }
}
