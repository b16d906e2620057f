/*
 * Defines the exception raised by the LON plug-in UI, built either from a fixed set of error
 * kinds, each carrying an EnumAttribute text, or from a free-form message.
 */
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.LON.Exception
{
	/// <summary>
	/// Handles Exceptions triggered from any Job class
	/// </summary>
	public class LONUIException : LONException
	{
		public enum eLONUIExceptionExceptionType
		{
			[EnumAttribute("Argument parameter cannot be null")]ArgumentNull,
			[EnumAttribute("Profile object corrupted")]ProfileObjectNotValid,
			[EnumAttribute("Storage Class not supported")]StorageClassNotSupported,
			[EnumAttribute("Template Directory not set")]TemplateDirectoryNotValid,
		}

		/// <summary>
		/// Passes the text the converter produces for the given kind to the base class as the
		/// message.
		/// </summary>
		public LONUIException(eLONUIExceptionExceptionType type) : base(EnumStringConverter.EnumToString<eLONUIExceptionExceptionType>(type))
		{
		}
		public LONUIException(string message) : base(message)
		{
		}
	}
}
