using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Objects.Items
{
    /// <summary>
    /// Macro attribute whose value can be set from a string and is bounded by Min and Max.
    /// </summary>
    public interface IMacroAttribute : IAttribute
    {
        void SetValue(string value);

        #region Data
        // Kind of Hw Attribute :  None (global GUI), AIChannel, AISetup,....

        eHwAttributeType HwAttributeType { get; }
        /// <summary>
        /// The bounds are floats; it is the implementation that decides whether it enforces them.
        /// </summary>
        float Max { get; }

        float Min { get; }

        #endregion

        #region Methods
        #endregion
    }
}
