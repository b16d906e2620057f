using System;

namespace JALBERIO.FXCommProN2.Server
{
	/// <summary>
	///    Exception for a parse failure
	/// </summary>
	public class WrongParseException : ApplicationException
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public WrongParseException()
		{			
		}
	}
}
