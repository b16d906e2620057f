using System;

namespace JALBERIO.FXCommProN2.Server
{
	/// <summary>
	///    Exception for a failed custom point write
	/// </summary>
	public class WriteCustomPointException : ApplicationException
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="message">The error message.</param>
		public WriteCustomPointException(string message) : base(message)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="message">The error message.</param>
		public WriteCustomPointException(string source, string message) : base(message)
		{
		}
	}
}
