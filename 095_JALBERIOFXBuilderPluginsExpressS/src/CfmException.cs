/*
 * An exception that carries a message and an inner exception, and records read-only whether the
 * failure is only a warning.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
	using System;


	public class CfmException : Exception
	{
		private bool m_IsWarning;

		public CfmException( string msg , Exception innerException , bool isWarning )
			: base( msg, innerException )
		{
			this.m_IsWarning = isWarning;
		}

		public bool IsWarning
		{
			get
			{
				return m_IsWarning;
			}
		}

	}
}
