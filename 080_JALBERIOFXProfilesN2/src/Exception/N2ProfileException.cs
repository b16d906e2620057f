/*
 * Defines the profile error types and turns a chosen type into an exception. The constructor
 * passes the type to EnumStringConverter.EnumToString and hands the resulting string to the
 * N2Exception constructor.
 */
using System;

using JALBERIO.Common.Exceptions;


namespace JALBERIO.FX.Profiles.N2.Exception
{
    /// <summary>
    /// N2ProfileException
    /// </summary>
    public class N2ProfileException : N2Exception
    {
        #region Exceptions type definitions
        ///<summary>
        /// Exception types provided by the current assembly
        ///</summary>
        public enum eN2ProfileExceptionType
        {
            /// <summary>
            /// Each member pairs a value with a description in EnumAttribute, and that value is
            /// what EnumToString receives.
            /// </summary>
            [JALBERIO.Common.Utilities.EnumAttribute("Xml Attribute not defined")]
            AttributeNotDefined,
            [JALBERIO.Common.Utilities.EnumAttribute("Firmware Version not supported")]
            FirmwareVersionNotSupported,
            [JALBERIO.Common.Utilities.EnumAttribute("Device type not supported")]
            DeviceNotSupported,
            [JALBERIO.Common.Utilities.EnumAttribute("Filename cannot be empty")]
            FilenameEmpty,
            /// <summary>
            /// These members have implicit values in declaration order, so inserting a member
            /// earlier renumbers every member after it.
            /// </summary>
            [JALBERIO.Common.Utilities.EnumAttribute("Argument parameter cannot be null")]
            ArgumentNull
        }
#endregion

        /// <summary>
        /// Creates a new N2ProfileException
        /// </summary>
        /// <param name="type">Exception type</param>
        public N2ProfileException(eN2ProfileExceptionType type)
            : base(JALBERIO.Common.Utilities.EnumStringConverter.EnumToString<eN2ProfileExceptionType>(type))
        {
        }

    }
}
