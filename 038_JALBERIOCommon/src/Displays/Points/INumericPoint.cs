/*
 * Describes a cloneable point whose numeric variant adds a localized label for its unit of
 * measure.
 */
using System;

using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Accounts;

namespace JALBERIO.Common.Displays.Points
{
    public interface INumericPoint : IPoint, ICloneable
    {
        ILocalizedLabel UoMLabel { get; }
    }
}
