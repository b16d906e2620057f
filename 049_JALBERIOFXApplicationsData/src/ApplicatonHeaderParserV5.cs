using System;

using System.Xml.XPath;
using XmlType = System.Xml.XPath;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Class ApplicatonHeaderParserV5
	/// </summary>
	public class ApplicatonHeaderParserV5 : ISectionParser
	{
		/// <summary>
		/// The Supervisor element is optional. When it is missing, SysLib is passed on as an empty
		/// string.
		/// </summary>
		private const string XML_SUPERVISOR = @"Configuration/Supervisor";
		private const string XML_ATT_SYSLIB = @"SysLib";
		/// <summary>
		/// Gets the section identifier of section parser.
		/// </summary>
		/// <value>
		/// The section identifier of section parser.
		/// </value>
		public eApdSectionID ApdSectionID
		{
			get
			{
				return eApdSectionID.ApplicationHeader;
			}
		}

        /// <summary>
        /// Gets the version no from which the parser implementation was made valid.
        /// </summary>
        /// <value>
        /// The version no from which the parser implementation was made valid.
        /// </value>
        public Version FromVersion
		{
			get
			{
				return new Version(0, 0, 0);
			}
		}

        /// <summary>
        /// Gets the version no to which the parser implementation still remains valid.
        /// </summary>
        /// <value>
        /// The version no to which the parser implementation still remains valid.
        /// </value>
        public Version ToVersion
		{
			get
			{
				return new Version(6, int.MaxValue, int.MaxValue);
			}
		}

        /// <summary>
        /// Parses the specified x path document.
        /// </summary>
        /// <param name="oXPathDocument">The x path document.</param>
        /// <param name="oUnknownBuilder">The builder interface to build the property system or any other system.</param>
        /// <param name="oParseContext">The application data parser context.</param>
        /// <param name="oParseEventHandler">The parse event handler invoked to notify the status of parser implementation.</param>
        public virtual void Parse(XmlType.XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
            //-- Make sure that the application header builder is supported.
            IApplicationHeaderBuilder oHeaderBuilder = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>();
            if (oHeaderBuilder == null)
                return;
			if (oParseEventHandler != null)
				oParseEventHandler.HandleEvent(eParseEvent.Application_header, 0);

			//-- Parse.
			XmlType.XPathNavigator oXmlNavigatorRoot = oXPathDocument.CreateNavigator();
			XmlType.XPathNavigator oXmlNavigatorSvcRecord = oXmlNavigatorRoot.SelectSingleNode("Configuration");

			string strName = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Name");
			string strGroup = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Group");
			string strModel = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Model");
			string strDescription = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Description");
			string strUser = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "User");
			string strCode = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Code");
            string strTool = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Tool");
			string strNameDevice = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Device");
            string strVersionFW = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "FWVersion");
			// UnitSystem must name an eMeasureSystem member exactly, with matching case. A missing
			// or unknown value makes Enum.Parse throw, and no header is added.
			string strUnitSystem = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "UnitSystem");
            string strSysLib = string.Empty;
            //-- Check if tag "Supervisor" exists to avoid error.
            oXmlNavigatorSvcRecord = oXmlNavigatorRoot.SelectSingleNode(XML_SUPERVISOR);
            if (oXmlNavigatorSvcRecord != null)
            {
                strSysLib = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, XML_ATT_SYSLIB);
            }
            // This parse runs after every field has been read but before AddHeader, so a bad unit
            // system leaves the builder untouched.
            eMeasureSystem eMeasureSystem = (eMeasureSystem)Enum.Parse(typeof(eMeasureSystem), strUnitSystem);

			//-- Add values.
			oHeaderBuilder.AddHeader(strName, 
                strGroup, 
                strModel, 
                strDescription, 
                strUser, 
                strCode, 
                strTool, 
                eMeasureSystem, 
                strNameDevice, 
                strVersionFW,
                "",
                "",
                strSysLib);
		}
	}
}
