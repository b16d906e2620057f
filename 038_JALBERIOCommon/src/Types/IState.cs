using System;

using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Named state of an enumerated type: the name shown to the user and the integer value it
    /// stands for.
    /// </summary>
    public interface IState : INameValueCouple<int, String>
    {
        /// <summary>
        /// "(value,name)" when bValueFirst, else "(name,value)", with the given separator.
        /// </summary>
        string Serialize(char chSeparator, bool bValueFirst);
    }
}
