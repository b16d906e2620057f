using System;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Services
{
    /// <summary>
    /// Read-only, cloneable list of parameters, searchable by key.
    /// </summary>
    public interface IParameters : IReadOnlyList<IParameter>, ICloneable
    {
        /// <summary>
        /// Get the parameter with the specified key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns>
        /// The searched parameter or null if the parameter isn't found.
        /// </returns>
        IParameter GetItemByKey(string key);
    }
}
