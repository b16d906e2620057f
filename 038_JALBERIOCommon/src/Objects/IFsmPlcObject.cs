/*
 * A PLC object described as an FSM: mutable state and link lists, general user code and an
 * Optimized flag.
 */
using JALBERIO.Common.Drawing;
using System.Collections.Generic;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Objects
{
    public interface IFsmPlcObject : IPLCObject
    {
        IList<IFSMState> States
        { get; }

        IList<IFSMLink> Links
        { get; }

        IFSMUserCode GeneralCode
        { get; }

        bool Optimized
        { get; }
    } 
}
