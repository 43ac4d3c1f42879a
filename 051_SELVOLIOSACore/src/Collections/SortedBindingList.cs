using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Binding list that can be put in order by a comparer; the order is stable for equal items
    /// and bound views get one Reset afterwards.
    /// </summary>
    public class SortedBindingList<T> : BindingListEx<T>
    {
        public void Sort(IComparer<T> comparer)
        {
            var sorted = Items.OrderBy(n => n, comparer ?? Comparer<T>.Default).ToList();
            Items.Clear();
            foreach (var item in sorted)
                Items.Add(item);
            ResetBindings();
        }
    }
}
