namespace JALBERIO.FX.Devices.Gateway
{
   /// <summary>
   /// The static class <c>XmlConstants</c> holds the different XML tag and
   /// keys used in the gateway configuration file
   /// </summary>
   static class XmlConstants
   {
      // #47009 - Generic tag attribute replace 9.0 non standard tag attributes in gateway
      internal const string K_NAME_ATTRIB = "Name";
      /// <summary>
      /// These constants are the attribute names used in the gateway configuration file, so
      /// changing a value breaks reading files written with the old name.
      /// </summary>
      internal const string K_KEY_ATTRIB = "Key";
      internal const string K_SELECTED_ATTRIB = "Selected";
      internal const string K_ID_ATTRIB = "ID";

      // Override for gateway point attributes
      internal const string K_GWBINDS_ATTRIB = "GwBinds";
      internal const string K_BINDTYPE_ATTRIB = "BindType";
      internal const string K_PROTOCOL_COMMAND_ATTRIB = "ProtocolCommand";
      /// <summary>
      /// K_BINDINGMODE_ATTRIB and K_MODE_ATTRIB both map to "Mode".
      /// </summary>
      internal const string K_BINDINGMODE_ATTRIB = "Mode";
      internal const string K_DEFAULT_VALUE_ATTRIB = "DefaultValue";
      internal const string K_PROTOCOL_ATTRIB = "Protocol";
      internal const string K_ADDRESS_ATTRIB = "Address";
      internal const string K_GWPOINTS_ATTRIB = "GwPoints";
      internal const string K_DESCRIPTION_ATTRIB = "Description";
      internal const string K_GWATTRIBUTES_ATTRIB ="GwAtts";
      internal const string K_ITEM_NUM_ATTRIB = "ItemNum";
      internal const string K_REGION_ATTRIB = "Region";
      internal const string K_MODE_ATTRIB = "Mode";
      internal const string K_GATEDEV_ATTRIB = "GwDev";
      internal const string K_DEV_TYPE_ATTRIB = "Type";
      internal const string K_SNVT_TYPE_ATTRIB = "Snvt";
      internal const string K_SNVT_LIST_ATTRIB = "SnvtList";
      internal const string K_GWOBJECT_ID_ATTRIB = "GwObjID";
   }

}
