/*
 * Extends BindingList<T> with a second event, ListChangedEx, which reports the items involved in a
 * change rather than their indexes. Each hiding list method performs the base operation, calls a
 * virtual hook that a subclass can override, then fires ListChangedEx. Both constructors also
 * subscribe to the base ListChanged event so that item changes and resets raised by the base list
 * are forwarded. Because these methods use new rather than override, they run only when called
 * through a BindingListEx reference; calls through BindingList<T> or IList<T> skip the hooks and
 * the extra event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace SELVOLIO.SA.Core.Collections
{
    public class BindingListEx<T> : BindingList<T>
    {
        //* Fields
        private bool _raiseListChangedEventsEx = true;

        //* Constructor
        public BindingListEx()
        {
            InitializeBaseListChangedEvent();
        }

        /// <summary>Create collection and duplicate supplied collection</summary>
        public BindingListEx(IList<T> list) : base(list)
        {
            InitializeBaseListChangedEvent();
        }

        //* Events
        public event EventHandler<ListChangedExEventArgs<T>> ListChangedEx;

        //* Event Handlers
        protected void FireListChangedEx(ListChangedExType type, T newItem, T oldItem)
        {
            if (_raiseListChangedEventsEx)
            {
                EventHelper.FireEvent(ListChangedEx, this, new ListChangedExEventArgs<T>(type, newItem, oldItem));
            }
        }
        protected void FireListChangedEx(ListChangedExType type, IEnumerable<T> newItems)
        {
            if (_raiseListChangedEventsEx)
            {
                EventHelper.FireEvent(ListChangedEx, this, new ListChangedExEventArgs<T>(type, newItems));
            }
        }

        //* Properties
        /// <summary>
        /// Gets or sets whether changes to the list will raise a ListChanged event. (RaiseListChangedEvents in BindingList seems to be buggy)
        /// </summary>
        public bool RaiseListChangedEventsEx { get { return _raiseListChangedEventsEx; } set { _raiseListChangedEventsEx = value; } }

        //* Methods
        protected void InitializeBaseListChangedEvent()
        {
            // Forwards only ItemChanged and Reset; other base notifications, such as the per-item
            // adds raised inside AddRange, are not translated here, since the wrapper methods fire
            // their own ListChangedEx.
            ListChanged += delegate(object s1, ListChangedEventArgs e1)
            {
                if (e1.ListChangedType == ListChangedType.ItemChanged)
                {
                    // If NewIndex no longer points inside the list, the indexer throws and the
                    // exception is swallowed, so no event is fired for that change.
                    try
                    {
                        FireListChangedEx(ListChangedExType.ItemChanged, this[e1.NewIndex], default(T));
                    }
                    catch { }
                }
                else if (e1.ListChangedType == ListChangedType.Reset)
                {
                    FireListChangedEx(ListChangedExType.Reset, default(T), default(T));
                }
            };
        }

        //* List Type Methods
        public new T this[int index]
        {
            get { return base[index]; }
            set
            {
                // The old item is read before the overwrite so both can be reported; the
                // assignment also reaches the subscribed handler as an ItemChanged notification.
                T oldItem = this[index];
                T newItem = value;
                base[index] = newItem;
                OnItemReplaced(oldItem, newItem);

                FireListChangedEx(ListChangedExType.ItemReplaced, newItem, oldItem);
            }
        }
        public new void Add(T item)
        {
            base.Add(item);
            OnItemAdded(item);

            FireListChangedEx(ListChangedExType.ItemAdded, item, default(T));
        }

        /// <summary>Creates and adds a new item to the list</summary>
        public new T AddNew()
        {
            T item = base.AddNew();
            OnItemAdded(item);

            FireListChangedEx(ListChangedExType.ItemAdded, item, default(T));

            return item;
        }
        /// <summary>Add collection of items</summary>
        public void AddRange(IEnumerable<T> collection)
        {
            // A null or empty collection does nothing. For three items, base.Add runs three times,
            // then one OnItemsAdded call and one ItemsAdded event carry the same enumerable that
            // was passed in.
            int count = collection != null ? collection.Count() : 0;
            if (count > 0)
            {
                for (int i = 0; i < count; i++)
                {
                    base.Add(collection.ElementAt(i));
                }

                OnItemsAdded(collection);

                FireListChangedEx(ListChangedExType.ItemsAdded, collection);
            }
        }
        public new void Clear()
        {
            base.Clear();
            OnItemsCleared();

            FireListChangedEx(ListChangedExType.Reset, default(T), default(T));
        }
        public new void Insert(int index, T item)
        {
            base.Insert(index, item);
            OnItemAdded(item);

            FireListChangedEx(ListChangedExType.ItemAdded, item, default(T));
        }
        public new bool Remove(T item)
        {
            bool result = base.Remove(item);
            OnItemRemoved(item);

            FireListChangedEx(ListChangedExType.ItemRemoved, item, default(T));

            return result;
        }
        public new void RemoveAt(int index)
        {
            // Captured before removal, because afterwards the index refers to the next item or is
            // out of range.
            T item = this[index];
            base.RemoveAt(index);
            OnItemRemoved(item);

            FireListChangedEx(ListChangedExType.ItemRemoved, item, default(T));
        }
        public void RaiseListChanged(ListChangedType listChangedType, int newIndex, int oldIndex)
        {
            // Raises the base ListChanged event directly; ItemChanged or Reset types passed here
            // also reach ListChangedEx through the constructor handler.
            OnListChanged(new ListChangedEventArgs(listChangedType, newIndex, oldIndex));
        }

        //* Virtual Methods
        public virtual void OnItemAdded(T item) { }
        public virtual void OnItemChanged(T item) { }
        public virtual void OnItemRemoved(T item) { }
        /// <summary>
        /// Hooks run after the base list has changed and before ListChangedEx fires, so an override
        /// sees the updated contents first.
        /// </summary>
        public virtual void OnItemReplaced(T oldItem, T newItem) { }
        public virtual void OnItemsAdded(IEnumerable<T> items) { }
        public virtual void OnItemsCleared() { }
    }
}
