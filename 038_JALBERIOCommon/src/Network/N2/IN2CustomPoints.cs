/*
 * Enumerable collection of custom points with Add, Remove, Count and a string indexer taking a
 * network item key.
 */
using System.Collections.Generic;

namespace JALBERIO.Common.Network.N2
{
    public interface IN2CustomPoints : IEnumerable<ICustomPoint>
    {
        void Add(ICustomPoint oCustomPoint);

        void Remove(ICustomPoint oCustomPoint);

        int Count
        {
            get;
        }

        ICustomPoint this[string strNetworkItemKey]
        {
            get;
        }
    }
}
