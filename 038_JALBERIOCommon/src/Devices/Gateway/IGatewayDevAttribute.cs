using JALBERIO.Common.Types;
using System.Collections.Generic;

namespace JALBERIO.Common.Devices.Gateway
{
    /// <summary>
    /// Attribute of a gateway point, holding its bindings and SNVT information.
    /// </summary>
    public interface IGatewayDevAttribute
    {
        #region weg2 Minor

        /// <summary>
        /// Short name is the key used for Sys91 module lookups.
        /// </summary>
        string ShortName { get; }
        string Description { get; }
        IList<IGatewayDevAttribBinding> Bindings { get; set;}

        string AttributeNumber { get;}
        string SNVTCompatibleList { get; }
        string SNVTType { get;}
        bool Selected { get;set;}

        /// <summary>
        /// Returns 0 if the attribute is a 4 byte value. Returns 1, 2, 4, or 8 if the attriute is a bit of 
        /// a virtual member. Returns 8 to 32 if the attribute is a composite of the given number of bits
        /// </summary>
        int BitSet { get;}

        /// <summary>
        /// Getter of the IGatewayDevAttribBinding associated to the specified binding type
        /// </summary>
        /// <param name="BindingType"></param>
        /// <returns></returns>
        IGatewayDevAttribBinding GetBinding(eBindingType BindingType);

        #endregion

        /// <summary>
        /// Parent point of this attribute.
        /// </summary>
        IGatewayDevPoint GwPoint { get; }

        /// <summary>
        /// Returns the Gateway object ID for the given attribute
        /// </summary>
        int GatewayObjectID { get; set; }

        /// <summary>
        /// Checks if the attribute support read on change in the underlying Gateway device
        /// </summary>
        bool IsCosReadingSupported { get;}

        /// <summary>
        /// Checks if the attribute can be written in the Supervisor code, e.g. to change setpoints in the room sensor
        /// </summary>
        bool IsDisplayWritable { get;}

    }
}
