/*
 * A read-only list of hardware resources that still allows appending through Add, and supports
 * lookup by resource type.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;

using JALBERIO.Common.Services;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Devices
{
    [Serializable()]
    public class HWResources : ReadOnlyList<IHWResource>, IHWResources
    {
        public HWResources() { }

        public HWResources(IEnumerable<IHWResource> list) : base(list) { }

        public void Add(IHWResource resource)
        {
            m_innerList.Add(resource);
        }

        public IHWResource this[eResourceType type]
        {
            get
            {
                // A linear scan that returns the first resource of the given type, or null if
                // there is none. Any later resource of the same type cannot be reached through
                // this indexer.
                for (int i = 0; i < Count; i++)
                    if (this[i].Type == type)
                        return this[i];

                return null;
            }
        }
    }
}
