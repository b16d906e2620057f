using System;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Thrown when an application file cannot be loaded; the inner exception holds the cause.
	/// </summary>
	public class ApplicationLoadException : ApplicationException
	{
		public ApplicationLoadException(string message) : base(message)
		{
		}

		public ApplicationLoadException(string message, Exception innerEx) : base(message, innerEx)
		{
		}
	}
}
