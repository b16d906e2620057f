/*
 * A user text that also carries an ICapability and a numeric Id, matching the lookup
 * GetSystemText(capability, textId).
 */
using System;

namespace JALBERIO.Common.Displays.Languages
{
    public interface IApplicationSystemText : IUserText, IComparable, ICloneable
    {
        ICapability Capability
        {
            get;
        }

        int Id
        {
            get;
        }
    }
}
