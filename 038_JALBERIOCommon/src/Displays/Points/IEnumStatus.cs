/*
 * Describes a cloneable, comparable status that pairs an integer with a string, and carries a
 * settable name and selection flag.
 */
using System;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Points
{
    public interface IEnumStatus : ICloneable, IState, INameValueCouple<int, string>, IComparable<INameValueCouple<int, string>>, IComparable
    {
        bool IsSelected { get; set; }
        string Name { get; set; }
    }
}
