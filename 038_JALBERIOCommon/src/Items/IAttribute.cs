using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Objects;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Interface for an attribute
    /// </summary>
    public interface IAttribute : IObjectItem
    {
        /// <summary>
        /// Return the attribute representative short value to be put in the stream
        /// </summary>
        /// <returns></returns>
        byte[] GetRawValue();

        /// <summary>
        /// Returns the default value defined for the FW attribute
        /// </summary>
        IValue DefaultValue { get; }

        /// <summary>
        /// Kind of attribute.
        /// </summary>
        eAttributeType AttributeType { get; }
    }
}
