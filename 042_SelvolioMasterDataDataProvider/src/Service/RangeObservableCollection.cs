/*
 * ObservableCollection that can add many items with a single Reset notification instead of one
 * event per item.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Collections.ObjectModel;

namespace Selvolio.MasterData.DataProvider.Service
{
    public class RangeObservableCollection<T> : ObservableCollection<T>
    {
        private bool _suppressNotification = false;

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            try
            {
                // While suppressed, per-item change events are dropped; exceptions thrown by any
                // handler are swallowed here.
                if (!_suppressNotification) base.OnCollectionChanged(e);
            }
            catch (Exception)
            {
            }
        }

        public void AddRange(IEnumerable<T> list)
        {
            if (list == null) throw new ArgumentNullException("list");

            _suppressNotification = true;

            foreach (T item in list)
            {
                this.Add(item);
            }
            _suppressNotification = false;

            // No added items are reported with Reset, so listeners must reload the whole list.
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }
    }
}
