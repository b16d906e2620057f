/*
 * Holds one configured task of an application button: the ITask chosen, the IApplicationTarget it
 * acts on, a ValidationTime and an IsMandatory flag. Name is read-only, while the task, target,
 * time and flag can all be replaced.
 */
using System;

using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.Common.Displays.Buttons
{
    public interface IApplicationTask : ICloneable
    {
        string Name
        {
            get;
        }

        ITask Task
        {
            get;
            set;
        }

        IApplicationTarget Target
        {
            get;
            set;
        }

        int ValidationTime
        {
            get;
            set;
        }

        bool IsMandatory
        {
            get;
            set;
        }
    }
}
