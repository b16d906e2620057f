using System;
using System.Collections.Generic;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Profiles.LON
{
    /// <summary>
    /// Class that contains the exception for LON module
    /// </summary>
    public class LONProfileException : Common.Exceptions.LONException
    {
        /// <summary>
        /// Each value carries its user-facing message in an EnumAttribute, so new values need one
        /// as well.
        /// </summary>
        public enum eLONProfileExceptionType
        {
            #region LON Module List

            /// <summary>
            /// Device type not supported
            /// </summary>
            [EnumAttribute("Device type not supported")]
            DeviceUnknown,
            /// <summary>
            /// Device type not supported
            /// </summary>
            [EnumAttribute("Device type not supported by template selected")]
            DeviceNotSupported,
            /// <summary>
            /// StorageClass not supported
            /// </summary>
            [EnumAttribute("StorageClass attribute value not supported")]
            StorageClassNotSupported,
            /// <summary>
            /// System NV are not compatible
            /// </summary>
            [EnumAttribute("System NV are not compatible with firmware device")]
            SystemNVNotCompatibleWithDevice,
            /// <summary>
            /// Direction not supported
            /// </summary>
            [EnumAttribute("Direction attribute value not supported")]
            DirectionNotSupported,
            /// <summary>
            /// PlugInMappingMode not supported
            /// </summary>
            [EnumAttribute("PlugInMappingMode attribute value not supported")]
            PlugInMappingModeNotSupported,
            /// <summary>
            /// Name attribute is empty
            /// </summary>
            [EnumAttribute("Name attribute value cannot be empty")]
            NameAttributeEmpty,
            /// <summary>
            /// SNVT type is empty
            /// </summary>
            [EnumAttribute("SNVT attribute value cannot be empty")]
            SNVTTypeAttributeEmpty,
            /// <summary>
            /// LonCardType is not supported
            /// </summary>
            [EnumAttribute("LON Card Type not supported")]
            LONCardTypeNotSupported,
            /// <summary>
            /// Attribute xmlNode is not supported
            /// </summary>
            [EnumAttribute("Attribute xmlNode not supported")]
            ArgumentOutOfRangeException,
            /// <summary>
            /// Program ID is not valid
            /// </summary>
            [EnumAttribute("Program ID not valid")]
            ProgramIDNotValid,
            /// <summary>
            /// SPID Format is not supported
            /// </summary>
            [EnumAttribute("SPID Format not supported")]
            SPIDFormatNotSupported,
            /// <summary>
            /// Self Documentation not valid
            /// </summary>
            [EnumAttribute("Self Documentation not valid")]
            SelfDocumentationNotValid,
            /// <summary>
            /// UCPTs file not created
            /// </summary>
            [EnumAttribute("UCPTs file not generated")]
            UCPTsFileNotCreated,
            /// <summary>
            /// Filename cannot be empty
            /// </summary>
            [EnumAttribute("Filename cannot be empty")]
            FilenameEmpty,
            /// <summary>
            /// Argument parameter cannot be null
            /// </summary>
            [EnumAttribute("Argument parameter cannot be null")]
            ArgumentNull,

            #endregion
        }

        /// <summary>
        /// Creates the exception with the description of the given type
        /// </summary>
        /// <param name="type"></param>
        public LONProfileException(eLONProfileExceptionType type) :
            base(EnumStringConverter.EnumToString<eLONProfileExceptionType>(type))
        {
        }

        /// <summary>
        /// Creates the exception with the given message
        /// </summary>
        /// <param name="message"></param>
        public LONProfileException(string message)
            : base(message)
        { }
    }
}
