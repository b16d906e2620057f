using System.Collections.Generic;

namespace JALBERIO.Network.LON
{
    /// <summary>
    /// Interface that represents a Lon Network (incoming-outgoing) Variables collection.
    /// </summary>
    public interface ILonNVs : System.Collections.IEnumerable
    {
        /// <summary>
        /// Interface that provides count of elements in the collection.
        /// </summary>
        int Count
        {
            get;
        }

        /// <summary>
        /// Interface that provides access to the NVs contained in the collection.
        /// </summary>
        ILonNV this[int index]
        {
            get;
        }
    }
}
