/*
 * Describes a cloneable data point that refers to a system item and holds its own settable Min and
 * Max. It also has separate read-only validity bounds and a password level.
 */
using System;

using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.Common.Displays.Points
{
    public interface ISystemDataPoint : IDataPoint, ICloneable
    {
        ISystem ReferencedItem { get; set; }

        double Max { get; set; }
        double Min { get; set; }

        double ValidityRangeMin { get; }
        double ValidityRangeMax { get; }
        
        ILevel PasswordLevel { get; set; }
    }
}
