/*
 * Holds, as internal compile-time constants, the strings the gateway code uses as XML attribute
 * names, so callers share a single spelling of each name instead of repeating literals.
 */
namespace JALBERIO.FX.Devices.Gateway {
    internal static class XmlConstants {
        internal const string K_NAME_ATTRIB = "Name";
        internal const string K_KEY_ATTRIB = "Key";

        internal const string K_SELECTED_ATTRIB = "Selected";
        internal const string K_ID_ATTRIB = "ID";

        internal const string K_GWBINDS_ATTRIB = "GwBinds";

        internal const string K_BINDTYPE_ATTRIB = "BindType";
        internal const string K_PROTOCOL_COMMAND_ATTRIB = "ProtocolCommand";

        /// <summary>
        /// Has the same value, "Mode", as K_MODE_ATTRIB, so both constants name one attribute;
        /// editing only one of them makes the two diverge.
        /// </summary>
        internal const string K_BINDINGMODE_ATTRIB = "Mode";
        internal const string K_DEFAULT_VALUE_ATTRIB = "DefaultValue";
        internal const string K_PROTOCOL_ATTRIB = "Protocol";
        internal const string K_ADDRESS_ATTRIB = "Address";

        internal const string K_GWPOINTS_ATTRIB = "GwPoints";
        internal const string K_DESCRIPTION_ATTRIB = "Description";

        internal const string K_GWATTRIBUTES_ATTRIB = "GwAtts";
        internal const string K_ITEM_NUM_ATTRIB = "ItemNum";

        internal const string K_REGION_ATTRIB = "Region";

        /// <summary>
        /// Equal to K_BINDINGMODE_ATTRIB; either constant reads the identical attribute name.
        /// </summary>
        internal const string K_MODE_ATTRIB = "Mode";

        internal const string K_GATEDEV_ATTRIB = "GwDev";
        internal const string K_DEV_TYPE_ATTRIB = "Type";

        internal const string K_SNVT_TYPE_ATTRIB = "Snvt";
        internal const string K_SNVT_LIST_ATTRIB = "SnvtList";
        internal const string K_GWOBJECT_ID_ATTRIB = "GwObjID";
    }//class XmlConstants
}//namespace JALBERIO.FX.Devices.Gateway
