/*
 * Wraps the application factory so a parser can pass in the application header fields and collect
 * the built header later. AddHeader forwards all thirteen values, in the same order, to
 * IApplicationFactory.CreateHeader. GetResult returns the header from the latest AddHeader, or
 * null if none was made. The factory comes from FactoryRepository at construction, and the
 * composite constructor also registers this builder's interfaces with that composite.
 */
using JALBERIO.FX.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities;

namespace JALBERIO.FX.Applications.Data
{
	public class ApplicationHeaderBuilder : UnknownBuilder, IApplicationHeaderBuilder
	{
		private IApplicationFactory m_oApplicationFactory;
		private IApplicationHeader m_oApplicationHeader;

		public ApplicationHeaderBuilder()
		{
			this.pInitialize();
		}

		public ApplicationHeaderBuilder(ICompositeBuilder oCompositeBuilder)
			: base(oCompositeBuilder)
		{
			this.pInitialize();
		}

		private void pInitialize()
		{
			m_oApplicationFactory = FactoryRepository.GetFactory<IApplicationFactory>();
		}

		#region IApplicationHeaderBuilder Members

		public void AddHeader(string strName,
							  string strCategory,
							  string strModel,
							  string strDex,
						      string strAuthor,
							  string strCode,
                              string strTool,
							  eMeasureSystem MeasureSystem,
							  string strDevice,
							  string strFwVersion,
							  string strFileVersion,
							  string strLastModification,
                              string sysLib)
		{
			// Each call replaces any earlier header; every argument except MeasureSystem is a
			// string, so position alone ties each value to its field.
			m_oApplicationHeader = m_oApplicationFactory.CreateHeader(strName,
																	  strCategory,
																	  strModel,
																	  strDex,
																	  strAuthor,
																	  strCode,
                                                                      strTool,
																	  MeasureSystem,
																	  strDevice,
																	  strFwVersion,
																	  strFileVersion,
																	  strLastModification,
                                                                      sysLib);
		}

		public IApplicationHeader GetResult()
		{
			return m_oApplicationHeader;
		}

		#endregion
	}
}
