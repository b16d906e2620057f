using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common.Database;
using System.IO;

namespace JALBERIO.FX.Compilers.Loggers
{
	/// <summary>
	/// Abstract Logger class
	/// </summary>
	public abstract class Logger:ILogSource 
	{
		protected FwDatabase m_Db;
		/// <summary>
		/// Log specified by parameter
		/// </summary>
		public abstract System.IO.Stream GetLoggingInfo( eLogFormat format );
		/// <summary>
		/// The database passed in is kept and read later by GetLoggingInfo.
		/// </summary>
		public Logger(FwDatabase db)
		{
			m_Db = db;
		}

	}
}
