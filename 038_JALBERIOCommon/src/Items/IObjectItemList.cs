using System;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Collection of IObjectItem containing AppInputs, AppOutputs or AppAttributes
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface IObjectItemList<T> : IReadOnlyList<T>, ICloneable where T : IObjectItem
    {
        /// <summary>
        /// Retrieve the IObjectItem with the passed name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        T GetItemByName(String name);

        /// <summary>
        /// Retrieve the IObjectItem with the passed Key
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        T GetItemByKey(String key);

        /// <summary>
        /// Returns the item that comes before the given one in the list.
        /// </summary>
        IApplicationItem GetPreviousItem(IApplicationItem item);

        /// <summary>
        /// Appends the item to the list.
        /// </summary>
        void Add(T item);

        /// <summary>
        /// Removes the item from the list.
        /// </summary>
        void Remove(T item);
    }
}
