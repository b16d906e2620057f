using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the NetworkProfiles section of an XML file.
    /// </summary>
    public class NetworkProfileParserV3 : ISectionParser
    {
        #region ISectionParser Members

        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.NetworkProfile; }
        }

        public Version FromVersion
        {
            // Covers every file version up to and including the whole 3.x range.
            get { return new Version(0, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(3, Int32.MaxValue, Int32.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // This version will not be capable of reading the ETP/TSP networks
            throw new InvalidSectionParserException("NetworkProfileParserV3.Parse the method is not yet implemented.");
        }

        #endregion
    }
}
