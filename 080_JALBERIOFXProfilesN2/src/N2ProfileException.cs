/*
 * Profile exception whose message is chosen from a fixed set of cases named by the nested enum.
 */
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Exceptions;
namespace JALBERIO.FX.Profiles.N2
{
    public class N2ProfileException : N2Exception
    {
        /// <summary>
        /// The message is the string EnumStringConverter returns for the given member; each member
        /// below carries its EnumAttribute text.
        /// </summary>
        public N2ProfileException(N2ProfileException.eN2ProfileExceptionType type)
            : base(EnumStringConverter.EnumToString<N2ProfileException.eN2ProfileExceptionType>(type))
        { }

        public enum eN2ProfileExceptionType
        {
            [EnumAttribute("Xml Attribute not defined")]
            AttributeNotDefined,

            [EnumAttribute("Firmware Version not supported")]
            FirmwareVersionNotSupported,

            [EnumAttribute("Device type not supported")]
            DeviceNotSupported,

            [EnumAttribute("Filename cannot be empty")]
            FilenameEmpty,

            [EnumAttribute("Argument parameter cannot be null")]
            ArgumentNull
        }
    }
}
