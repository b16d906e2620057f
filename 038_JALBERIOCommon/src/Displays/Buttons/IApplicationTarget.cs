/*
 * A cloneable target of an application task, given by TargetID and CompleteName; IPage implements
 * it.
 */
using System;

namespace JALBERIO.Common.Displays.Buttons
{
    public interface IApplicationTarget : ICloneable
    {
        string TargetID
        {
            get;
        }

        string CompleteName
        {
            get;
        }
    }
}
