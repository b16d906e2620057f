using System;
using System.Collections.Generic;

namespace JALBERIO.Common.Types
{
    /// <remarks>
    /// Arrays are declared like the first % ascii character and the next chars up to the first %
    /// Array chars sample: %K0%和%K0+500%(2)
    /// </remarks>
    public interface IArrayType : IType
    {
        /// <summary>
        /// Every element of the array has this type.
        /// </summary>
        IType ElementType
        {
            get;
        }

        /// <summary>
        /// Two overloads, taking an array or any sequence.
        /// </summary>
        IArrayValue CreateValue(IValue[] values);
        IArrayValue CreateValue(IEnumerable<IValue> values);

    }
}
