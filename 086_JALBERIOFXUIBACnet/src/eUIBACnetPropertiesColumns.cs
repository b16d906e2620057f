/*
 * Names the two property columns, each labelled by its Enum text.
 */
using System;
using JALBERIO.Common.Utilities;
namespace JALBERIO.FX.UI.BACnet
{
    enum eUIBACnetPropertiesColumns
    {	
        [Enum("Property name")]
        Name,		
        [Enum("Property value")]
        Value,
    }
}
