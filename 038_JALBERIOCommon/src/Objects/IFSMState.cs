/*
 * An FSM state with identity strings, output configurations, user code with its position, and a
 * System.Drawing Rectangle position.
 */
using System.Drawing;
using System.Collections.Generic;

namespace JALBERIO.Common.Objects
{
    public interface IFSMState
    {
        string Name
        { get; }

        string Description
        { get; }

        string Key
        { get; }

        eUserCodePosition UserCodePosition
        { get; }

        IList<IFSMStateOutConfig> Outputs
        { get; }

        IFSMUserCode UserCode
        { get; }

        Rectangle Position
        {get; }
    }
}
