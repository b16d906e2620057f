/*
 * A user-editable text with a numeric Id for one state of an application event.
 */
using System;

namespace JALBERIO.Common.Displays.Events
{
    public interface IApplicationEventStatus : IUserText, IComparable, ICloneable
    {
        int Id
        {
            get;
        }
    }
}
