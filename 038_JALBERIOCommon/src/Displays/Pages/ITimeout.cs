/*
 * A page timeout that is also a state and an int and string name-value couple, comparable with
 * other couples; IsDefault and Id are read-only.
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Displays.Pages
{
    public interface ITimeout : IState, INameValueCouple<int, string>, IComparable<INameValueCouple<int, string>>
    {
        bool IsDefault
        {
            get;
        }

        int Id
        {
            get;
        }
    }
}
