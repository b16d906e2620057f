/*
 * Describes an activable scheduler bound to an application item. It has a point type, an editable
 * display name and separate password levels for editing and viewing.
 */
using System;

using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.Common.Displays.Schedulers
{
    public interface IApplicationScheduler : IActivableItem
    {
        IPointType Type { get; }
        
        String DisplayName { get; set; }

        ILevel EditPasswordLevel { get; set; }
        ILevel ViewPasswordLevel { get; set; }

        IApplicationItem ReferencedItem { get;}
    }
}
