using System.Collections.Generic;
using System.Text;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// Stores conversion errors
	/// </summary>
	class ConversionErrors
	{
		/// <summary>
		/// There is one shared list per process, created on first use. Results from an earlier
		/// conversion remain until Clear is called.
		/// </summary>
		internal static ConversionErrors GetInstance()
		{
			if (ms_oInstance == null)
			{
				ms_oInstance = new ConversionErrors();
			}
			return ms_oInstance;
		}

		#region Constructor/destructor
		// Private because this class uses the singleton design pattern
		private ConversionErrors()
		{
		}
		#endregion

		#region Public methods
		internal void Clear()
		{
			m_oListErrors.Clear();
		}

		internal void Add(ConversionError oConvError)
		{
			m_oListErrors.Add(oConvError);
		}

		/// <summary>
		/// Returns the number of errors
		/// </summary>
		/// <param name="eLevel">0 handeld as a wild card will match all the errors</param>
		/// <returns>The numner of errors</returns>
		internal int ErrorsCount(ConversionError.Level eLevel)
		{
			int nCount = 0;
			foreach (ConversionError oConvError in m_oListErrors)
			{
				// A level of 0 acts as a wild card and counts every error. This relies on 0 not
				// being used as a real level.
				if ((eLevel == 0) || (oConvError.ErrorLevel == eLevel))
				{
					nCount++;
				}
			}
			return nCount;
		}

		/// <summary>
		/// Gets the description (message) of the errors that match the provided error level
		/// </summary>
		/// <param name="eLevel">The error error level of the errors of which a description will be retrieved</param>
		/// <returns></returns>
		internal string GetDescription(ConversionError.Level eLevel)
		{
			System.Text.StringBuilder oSbMessage = new System.Text.StringBuilder();
			foreach (ConversionError oConvError in m_oListErrors)
			{
				// The same wild card applies here. Each matching description goes on its own line,
				// and the result is empty when nothing matches.
				if ((eLevel == 0) || (eLevel == oConvError.ErrorLevel))
					oSbMessage.AppendLine(oConvError.Description);
			}
			return oSbMessage.ToString();
		}
		#endregion
		#region Private members
		private List<ConversionError> m_oListErrors = new List<ConversionError>();
		private static ConversionErrors ms_oInstance = null;
		#endregion
	}
}
