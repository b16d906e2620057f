/*
 * A list of Tab descriptors whose Dispose only empties the list.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine
{
    class Tabs : List<Tab>
    {
        internal void Dispose()
        {
            Clear();
        }
    }
}
