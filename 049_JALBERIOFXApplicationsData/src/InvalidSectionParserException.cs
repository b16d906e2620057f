using System;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Derives from ApplicationException, so handlers catching ApplicationException also catch
	/// this; every constructor requires a message.
	/// </summary>
	public class InvalidSectionParserException : ApplicationException
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="message">Then message being conveyed</param>
		public InvalidSectionParserException(string message) : base (message)
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="message">Then message being conveyed</param>
		/// <param name="innerEx">An exception this exception is based upon</param>
		public InvalidSectionParserException(string message, Exception innerEx) : base(message, innerEx)
		{
		}
	}
}
