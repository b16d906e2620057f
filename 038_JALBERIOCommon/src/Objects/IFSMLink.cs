/*
 * A link between two FSM states with name, description, priority, extra path points and enumerable
 * conditions. Origin and destination are IFSMState references, so links act as the edges between
 * states.
 */
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Drawing;

namespace JALBERIO.Common.Objects
{
    public interface IFSMLink
    {
        string Name 
        { get; }

        string Description 
        { get; }

        IFSMState OriginState 
        { get; }

        IFSMState DestinationState
        { get; }

        IGraphicPath ExtraPoints
        { get; }

        int Priority 
        { get; }

        IEnumerable<IFSMLinkCondition> Conditions
        { get; }
    }
}
