/*
 * Describes a button set up in a display application. It holds the set of physical buttons it
 * combines, the tasks run on press and on release, an optional password level and an autorepeat
 * setting. Read-only flags such as AllowsPasswordProtection, AllowsAutorepeat, CanBeRemoved and
 * IsEditable go with the settable members. It can be compared and cloned.
 */
using System;

using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Buttons
{
    public interface IApplicationButton : IComparable, ICloneable
    {
        bool Autorepeat
        {
            get;
            set;
        }

        ILevel PasswordLevel
        {
            get;
            set;
        }

        ObservableSet<IApplicationTask> TaskOnPress
        {
            get;
            set;
        }

        ObservableSet<IApplicationTask> TaskOnRelease
        {
            get;
            set;
        }

        /// <summary>
        /// This set of physical buttons is what IDisplayApplication.CheckButtonsCombination checks
        /// for uniqueness against the other application buttons.
        /// </summary>
        ObservableSet<IButton> Buttons
        {
            get;
            set;
        }

        string Id
        {
            get;
        }

        string Name
        {
            get;
        }

        string IconId
        {
            get;
        }

        bool AllowsPasswordProtection
        {
            get;
        }

        bool AllowsAutorepeat
        {
            get;
        }

        bool CanBeRemoved
        {
            get;
        }

        bool IsEditable
        {
            get;
        }

        bool IsMultipleButton
        {
            get;
        }
    }
}
