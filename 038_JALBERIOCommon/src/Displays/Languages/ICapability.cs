/*
 * A comparable display capability with an integer Id and a description.
 */
using System;

namespace JALBERIO.Common.Displays.Languages
{
    public interface ICapability : IComparable
    {
        int Id
        {
            get;
        }

        string Description
        {
            get;
        }
    }
}
