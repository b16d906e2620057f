using System;

namespace JALBERIO.FXCommProN2.Server
{
	/// <summary>
	///    Exception for a failed custom point read
	/// </summary>
	public class ReadCustomPointException : ApplicationException
	{		
			/// <summary>
			/// Constructor.
			/// </summary>
			/// <param name="message">The error message.</param>
			public ReadCustomPointException(string message) : base(message)
			{
			}

			/// <summary>
			/// Constructor.
			/// </summary>
			/// <param name="message">The error message.</param>
			public ReadCustomPointException(string source, string message) : base(message)
			{
			}
	}
}
