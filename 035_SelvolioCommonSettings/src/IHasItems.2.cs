using System.Collections.Generic;

namespace Selvolio.Common.Settings
{
    /// <summary>
    /// Defines Add, Remove and Clear-Methods for a generic list.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface IHasItems <T> : IHasItems
    {
        /// <summary>
        /// The items the setting contains.
        /// </summary>
        IEnumerable<T> Items { get; }

        /// <summary>
        /// Adds an item to the list.
        /// </summary>
        /// <param name="item"></param>
        void Add(T item);

        /// <summary>
        /// Clears the whole list.
        /// </summary>
        void Clear();

        /// <summary>
        /// Removes an item from the list.
        /// </summary>
        /// <param name="item"></param>
        void Remove(T item);
    }
}
