using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Macro;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Class ParseContext
	/// </summary>
	public class ParseContext : IParseContext
	{
		/// <summary>
		/// Set once in the constructor and only read afterwards, so one parse run sees a single
		/// setting.
		/// </summary>
		private bool m_bLoadGraphicSymbols;

		/// <summary>
		/// Initializes a new instance of the <see cref="ParseContext" /> class.
		/// </summary>
		/// <param name="bLoadGraphicSymbols">Indicate whether to load graphic symbols during parsing.</param>
		public ParseContext(bool bLoadGraphicSymbols)
		{
			m_bLoadGraphicSymbols = bLoadGraphicSymbols;
		}

		/// <summary>
		/// Gets a value indicating whether to load graphic symbols during parsing.
		/// </summary>
		/// <value><c>true</c> if to load graphic symbols; otherwise, <c>false</c>.</value>
		public bool LoadGraphicSymbols
		{
			get
			{
				return m_bLoadGraphicSymbols;
			}
		}
	}
}
