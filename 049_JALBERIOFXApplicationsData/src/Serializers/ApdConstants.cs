/*
 * Collects string and char constants that name XML elements and attributes: HeaderConstants for
 * header fields, and LONConstants for a LON profile with its items, functional blocks and linked
 * entries. Both are static classes of const fields, so the compiler copies each value into every
 * assembly that references it. After a value changes, those assemblies must be rebuilt, and XML
 * written with the old name will no longer match the new one.
 */
using System;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    public static class HeaderConstants
    {
        public const string XML_NAME = "Name";
        public const string XML_GROUP = "Group";
        public const string XML_CODE = "Code";
        public const string XML_USER = "User";
        public const string XML_TOOL = "Tool";
        public const string XML_DESCRIPTION = "Description";
        public const string XML_MODEL = "Model";
        public const string XML_DEVICE = "Device";
        public const string XML_FWVERSION = "FWVersion";
        public const string XML_APDVERSION = "Version";
        public const string XML_APD_LASTMODIFICATION = "LastModification";
        public const string XML_UNIT = "UnitSystem";

    }

    public static class LONConstants
    {
        public const string PROFILE_PLUGINMAPPINGMODE_ATTRIBUTE = "PlugInMappingMode";
        public const string XML_LONPROFILE = "LONProfile";
        public const string XML_LONHEADER = "Header";
        public const string XML_LONITEMS = "Items";
        public const string XML_LONITEM = "Item";
        public const string XML_LONFUNCIONALBLOCKS = "FuncBlocks";
        public const string XML_LONFUNCIONALBLOCK = "FuncBlock";

        /// <summary>
        /// Some values repeat across the two classes: ATTRIBUTE_NAME and HeaderConstants.XML_NAME
        /// both hold "Name". They give the same text but are kept as separate constants.
        /// </summary>
        public const string ATTRIBUTE_NAME = "Name";
        public const string ATTRIBUTE_POINTKEY = "PointKey";
        public const string ATTRIBUTE_SELFDOC = "SelfDoc";
        public const string ATTRIBUTE_STORAGECLASS = "StorageClass";
        public const string ATTRIBUTE_DIRECTION = "Direction";
        public const string ATTRIBUTE_SNVT = "SNVT";
        public const string ATTRIBUTE_RAWVALUE = "RawValue";
        public const string ATTRIBUTE_FUNCTIONALBLOCKKEY = "FuncBlockKey";

        public const string ATTRIBUTE_LON_INDEX = "Index";
        public const string ATTRIBUTE_IS_SYSTEM = "IsSystem";

        public const string XML_LINKEDITEMS = "LinkedNVs";
        public const string XML_LINKEDITEM = "LinkedNV";

        public const string PROFILE_LOCATION_ATTRIBUTE = "Location";

        /// <summary>
        /// The two separators are single chars, a comma and a period, so they can be passed
        /// straight to char-based splitting and joining.
        /// </summary>
        public const char CP_SELFDOC_SEPARATOR = ',';
        public const char CP_SELECTOR_SEPARATOR = '.';
        public const string CP_SELFDOC_FLAG = "\\x80";

    }

}
