/*
 * Defines the exception raised for LON profile errors, along with a fixed set of error kinds. Each
 * kind carries a descriptive text in an EnumAttribute. One constructor turns a kind into the
 * message passed to LONException, and the other passes a caller's message through unchanged.
 */
using System;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.FX.Profiles.LON.Exception
{
      /// <summary>
      /// Adds no state of its own. The only difference between the two constructors is where the
      /// base message comes from.
      /// </summary>
      public class LONProfileException : LONException
      {
            /// <summary>
            /// Every Netwokl Exception must has a type 
            /// </summary>
            public enum eLONProfileExceptionType
            {
                  /// <summary>
                  /// The attribute text on each member is what EnumStringConverter is given to work
                  /// with when the type-based constructor builds the message.
                  /// </summary>
                  [EnumAttribute("Device type not supported")]
                  DeviceUnknown,
                  [EnumAttribute("Device type not supported by template selected")]
                  DeviceNotSupported,
                  [EnumAttribute("StorageClass attribute value not supported")]
                  StorageClassNotSupported,
                  [EnumAttribute("System NV are not compatible with firmware device")]
                  SystemNVNotCompatibleWithDevice,
                  [EnumAttribute("Direction attribute value not supported")]
                  DirectionNotSupported,
                  [EnumAttribute("PlugInMappingMode attribute value not supported")]
                  PlugInMappingModeNotSupported,
                  [EnumAttribute("Name attribute value cannot be empty")]
                  NameAttributeEmpty,
                  [EnumAttribute("SNVT attribute value cannot be empty")]
                  SNVTTypeAttributeEmpty,
                  [EnumAttribute("LON Card Type not supported")]
                  LONCardTypeNotSupported,
                  /// <summary>
                  /// This is an enum member of this type, not the System exception class of the
                  /// same name; its attribute text refers to an unsupported xmlNode attribute.
                  /// </summary>
                  [EnumAttribute("Attribute xmlNode not supported")]
                  ArgumentOutOfRangeException,
                  [EnumAttribute("Program ID not valid")]
                  ProgramIDNotValid,
                  [EnumAttribute("SPID Format not supported")]
                  SPIDFormatNotSupported,
                  [EnumAttribute("Self Documentation not valid")]
                  SelfDocumentationNotValid,
                  [EnumAttribute("UCPTs file not generated")]
                  UCPTsFileNotCreated,
                  [EnumAttribute("Filename cannot be empty")]
                  FilenameEmpty,
                  /// <summary>
                  /// Adding a new kind needs its own EnumAttribute so the type-based constructor
                  /// has text to convert.
                  /// </summary>
                  [EnumAttribute("Argument parameter cannot be null")]
                  ArgumentNull,
            }


            /// <summary>
            /// Constructor with specifc message
            /// </summary>
            public      LONProfileException(eLONProfileExceptionType type) : base(EnumStringConverter.EnumToString<eLONProfileExceptionType>(type))
            {
             
            }

            /// <summary>
            /// Use this constructor when the message does not fit one of the fixed kinds; the
            /// string reaches LONException as given.
            /// </summary>
            public LONProfileException(String message) : base(message)
            {
            
            }

      }//---End  Class  LONProfileException
}
