using System;
using System.Collections.Generic;
using JALBERIO.Common.Application.Data;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Process-wide table of section readers and special-object readers, each kept as a list per
	/// key. Lookup returns the first registered reader whose version range holds the requested
	/// version, so registration order decides which reader wins when ranges overlap.
	/// </summary>
	public class ParserRegistry
	{
		/// <summary>
		/// The constructor is private, so GetInstance is the only way in. All built-in readers are
		/// registered here before anything can call Find.
		/// </summary>
		private ParserRegistry()
		{
			m_oDictSectionParsers = new Dictionary<eApdSectionID, List<ISectionParser>>();
			m_oDictObjectParsers = new Dictionary<string, List<ISpecialObjectParser>>();

			//-------- Pre-register special-object parsers --------
			pRegisterObjectParser(new PLCParserV5());
            pRegisterObjectParser(new XtXpParserV5());
			pRegisterObjectParser(new GatewayObjectParserV5());
			pRegisterObjectParser(new GatewayObjectParserV6());

			//-------- Pre-register section-parsers --------

			//-- APD_1_0_0
			pRegisterSectionParser(new GatewayDevicesParserV5());
			pRegisterSectionParser(new ApplicatonHeaderParserV5());
			pRegisterSectionParser(new NetworkProfileParserV3());
			pRegisterSectionParser(new NetworkProfileParserV4());
			pRegisterSectionParser(new EventsParserV4());
			pRegisterSectionParser(new EventsParserV6());
			pRegisterSectionParser(new TrendsParserV4());
			pRegisterSectionParser(new TrendsParserV6());
			pRegisterSectionParser(new DeviceAppsParserV5());
			pRegisterSectionParser(new DeviceAppsParserV6());
			pRegisterSectionParser(new N2ProfileParserV4());
			pRegisterSectionParser(new LONProfileParserV4());
			pRegisterSectionParser(new DisplaysParserV4());
			pRegisterSectionParser(new DisplaysParserV5());
			pRegisterSectionParser(new DisplaysParserV6());
			pRegisterSectionParser(new AddressBookParserV5());
			pRegisterSectionParser(new ServicesParserV5());
			pRegisterSectionParser(new ServicesParserV6());
			pRegisterSectionParser(new HwResourcesParserV5());
			pRegisterSectionParser(new HwResourcesParserV6());
			
			//-- APD_3_0_0
			pRegisterSectionParser(new ContidionsParserV5());
			pRegisterSectionParser(new ExportParserV3());
			
			//-- APD_4_0_0
			pRegisterSectionParser(new TemplateInfoParser());
			pRegisterSectionParser(new BACnetProfileParserV5());
			
			//-- APD_5_0_0
			pRegisterSectionParser(new DeviceNetworkStructureParserV4());
			pRegisterSectionParser(new DeviceNetworkStructureParserV5());
			pRegisterSectionParser(new DeviceNetworkStructureParserV6());
		}

		/// <summary>
		/// Gets the singleton instance of this class.
		/// </summary>
		/// <returns>An instance of ParserRegistry</returns>
		public static ParserRegistry GetInstance()
		{
			// Lazy creation without a lock. Two threads that arrive first could each build a
			// registry, and parsers added through Register on the discarded one would be lost.
			if (ms_oInstance == null)
				ms_oInstance = new ParserRegistry();
			return ms_oInstance;
		}


        #region private methods

        private void pRegisterSectionParser(ISectionParser oSectionParser)
		{
			List<ISectionParser> oList = null;
			m_oDictSectionParsers.TryGetValue(oSectionParser.ApdSectionID, out oList);
			if (oList == null)
			{
				oList = new List<ISectionParser>();
				m_oDictSectionParsers.Add(oSectionParser.ApdSectionID, oList);
			}
			// A duplicate registration is appended to the list and never replaced. Because Find
			// stops at the first match, a later reader for the same range is never chosen.
			m_oDictSectionParsers[oSectionParser.ApdSectionID].Add(oSectionParser);
		}

		private void pRegisterObjectParser(ISpecialObjectParser oObjectParser)
		{
			List<ISpecialObjectParser> oList = null;
			// Keys are stored upper-cased, and every lookup upper-cases too, so identifiers match
			// without regard to case. A null identifier throws here.
			string strObjectSwID = oObjectParser.ObjectSoftwareID.ToUpper();
			m_oDictObjectParsers.TryGetValue(strObjectSwID, out oList);
			if (oList == null)
			{
				oList = new List<ISpecialObjectParser>();
				m_oDictObjectParsers.Add(strObjectSwID, oList);
			}
			m_oDictObjectParsers[strObjectSwID].Add(oObjectParser);
		}
        #endregion
        /// <summary>
        /// Registers the specified parser.
        /// </summary>
        /// <param name="oParser">The parser to be registered.</param>
        public void Register(ISectionParser oParser)
		{
			pRegisterSectionParser(oParser);
		}

		/// <summary>
		/// Registers the specified parser.
		/// </summary>
		/// <param name="oParser">The parser to be registered.</param>
		public void Register(ISpecialObjectParser oParser)
		{
			pRegisterObjectParser(oParser);
		}

		/// <summary>
		/// Determines whether the specified software ID is a special object,
		/// which shall be treated in a different process to default application object. 
		/// </summary>
		/// <param name="strObjectSwID">The software identifier.</param>
		/// <returns>
		///   true, if the object is a special one; else, false.
		/// </returns>
		public bool IsSpecialObject(string strObjectSwID)
		{
			// Only reports whether any reader exists for the identifier. A reader for the file's
			// version may still be missing, in which case Find returns null.
			strObjectSwID = strObjectSwID.ToUpper();
			return (m_oDictObjectParsers.ContainsKey(strObjectSwID));
		}

		/// <summary>
		/// Finds the special object parser specified by software identifier and version.
		/// </summary>
		/// <param name="strObjectSwID">The software identifier given.</param>
		/// <param name="oVersion">The version given.</param>
		/// <returns>
		/// An instance of <see ref="ISpecialObjectParser"/>, while null if not found
		/// </returns>
		public ISpecialObjectParser Find(string strObjectSwID, Version oVersion)
		{
			ISpecialObjectParser oParser = null;
			strObjectSwID = strObjectSwID.ToUpper();
			List<ISpecialObjectParser> oList = null;
			m_oDictObjectParsers.TryGetValue(strObjectSwID, out oList);
			if (oList != null)
			{
				foreach (ISpecialObjectParser oTempParser in oList)
				{
					// Both ends are inclusive. For example, version 5.3.0 matches XtXpParserV5,
					// whose range is 0.0.0 to 5.MaxValue.MaxValue, but version 6.0.0 does not.
					if (oTempParser.FromVersion.CompareTo(oVersion) <= 0 &&
						oTempParser.ToVersion.CompareTo(oVersion) >= 0)
					{
						oParser = oTempParser;
						break;
					}
				}
			}
			return oParser;
		}

		/// <summary>
		/// Finds the section parser specified by section identifier and version.
		/// </summary>
		/// <param name="eSectionID">The section identifier given.</param>
		/// <param name="oVersion">The version given.</param>
		public ISectionParser Find(eApdSectionID eSectionID, Version oVersion)
		{
			ISectionParser oParser = null;
			List<ISectionParser> oList = null;
			m_oDictSectionParsers.TryGetValue(eSectionID, out oList);
			if (oList != null)
			{
				foreach (ISectionParser oTempParser in oList)
				{
					if (oTempParser.FromVersion.CompareTo(oVersion) <= 0 &&
						oTempParser.ToVersion.CompareTo(oVersion) >= 0)
					{
						oParser = oTempParser;
						break;
					}
				}
			}
			// Unlike the object lookup, a missing section reader is a hard error and not a null
			// result.
			if (oParser == null)
			{
				throw new InvalidSectionParserException("ParserRegistry.Find() - Parser not found (Section " + eSectionID + ")");
			}
			return oParser;
		}


        private Dictionary<eApdSectionID, List<ISectionParser>> m_oDictSectionParsers;
		private Dictionary<string, List<ISpecialObjectParser>> m_oDictObjectParsers;
		private static ParserRegistry ms_oInstance;
	}
}
