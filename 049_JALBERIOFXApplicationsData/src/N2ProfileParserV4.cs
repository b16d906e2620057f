/*
 * Reads the N2Profile section into an N2 profile builder. When
 * Configuration/NetworkProfiles/N2Profile exists, Parse creates the profile and then handles each
 * Region in turn. It converts the region's numeric ID to an eN2Type, adds the region, and passes
 * the returned handle to ptParseN2Points for the region's Point children. Finally it adds each
 * Records/Record entry as a custom point.
 */
using System;
using System.Xml.XPath;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the N2Profile section of an XML file.  
    /// </summary>
    public class N2ProfileParserV4 : ISectionParser
    {
        #region ISectionParser Members

        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.N2Profile; }
        }

        public Version FromVersion
        {
            get { return new Version(4, 0, 0); }
        }

        public Version ToVersion
        {
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose IN2ProfileBuilder, the section is skipped.
            IN2ProfileBuilder oN2ProfileBuilder = oUnknownBuilder.QueryInterface<IN2ProfileBuilder>();
            if (oN2ProfileBuilder == null)
            {
                return;
            }

            if (oParseEventHandler != null)
            {
                oParseEventHandler.HandleEvent(eParseEvent.PARSING_N2_PROFILE, 0);
            }
            
            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();

            // The profile path is taken from the document root in one step; a document without it
            // gets no profile at all.
            XPathNavigator oNavigatorN2Profile = oXPathNavigator.SelectSingleNode("Configuration/NetworkProfiles/N2Profile");

            if (oNavigatorN2Profile != null)
            {
                // The profile is created once, before any region. Custom points are added only
                // after every region has been read, whatever their order in the document.
                oN2ProfileBuilder.AddN2Profile();

                // Loop through all Regions
                XPathNodeIterator oIteratorN2Region = oNavigatorN2Profile.Select("Region");
                while ( oIteratorN2Region.MoveNext() )
                {
                    String strN2RegionId = oIteratorN2Region.Current.GetAttribute("ID", "");

                    // Convert Region ID into corresponding N2 Type ID
                    eN2Type eN2TypeID = ptGetN2RegionFromString(strN2RegionId);

                    // Create the corresponding N2 Region
                    IHandle<JALBERIO.Common.Network.N2.IN2Region> oHandleN2Region = oN2ProfileBuilder.AddN2Region(eN2TypeID);

                    // Loop through all points
                    ptParseN2Points(oIteratorN2Region.Current, oHandleN2Region, oN2ProfileBuilder);

                }

                // Loop through all custom points
                XPathNodeIterator oIteratorCustomPoints = oNavigatorN2Profile.Select("Records/Record");

                // Add the predefined custom point
                ptParseCustomPoints(oIteratorCustomPoints, oN2ProfileBuilder);
            }

        }

        /// <summary>
        /// Get the corresponding N2Type from String
        /// </summary>
        /// <param name="strRegionID"></param>
        /// <returns></returns>
        protected eN2Type ptGetN2RegionFromString(String strRegionID)
        {
            // Int32.Parse throws FormatException for an empty or non-numeric ID. IDs 1 to 7 map to
            // Region_1 to Region_7 and 100 maps to Record. Any other number, such as 0 or 8,
            // returns Region_1 because that is the initial value.
            Int32 iRegionID = Int32.Parse(strRegionID);

            eN2Type eN2TypeID = eN2Type.Region_1;

            switch (iRegionID)
            {
                case 1: eN2TypeID = eN2Type.Region_1; break;
                case 2: eN2TypeID = eN2Type.Region_2; break;
                case 3: eN2TypeID = eN2Type.Region_3; break;
                case 4: eN2TypeID = eN2Type.Region_4; break;
                case 5: eN2TypeID = eN2Type.Region_5; break;
                case 6: eN2TypeID = eN2Type.Region_6; break;
                case 7: eN2TypeID = eN2Type.Region_7; break;
                case 100: eN2TypeID = eN2Type.Record; break;
            }

            return eN2TypeID;
        }

        /// <summary>
        /// Adds each Point of one region under the given region handle. The point Number is passed
        /// on as a string, and missing attributes arrive as empty strings.
        /// </summary>
        private void ptParseN2Points(XPathNavigator oNavigatorN2Region, IHandle<JALBERIO.Common.Network.N2.IN2Region> oHandleN2Region, IN2ProfileBuilder oN2ProfileBuilder)
        {
            // Loop through all points in a region
            XPathNodeIterator oIteratorN2Point = oNavigatorN2Region.Select("Point");
            while (oIteratorN2Point.MoveNext())
            {
                String strPointNumber = oIteratorN2Point.Current.GetAttribute("Number", "");

                String strSName = oIteratorN2Point.Current.GetAttribute("SName", "");
                String strLName = oIteratorN2Point.Current.GetAttribute("LName", "");

                String strPointKey = oIteratorN2Point.Current.GetAttribute("PointKey", "");

                oN2ProfileBuilder.AddN2Point(oHandleN2Region, strPointNumber, strPointKey, strLName, strSName);
            }
        }

        /// <summary>
        /// Custom points take the Record's PointReference attribute as their name and its PointKey
        /// as their key; an iterator with no records adds nothing.
        /// </summary>
        private void ptParseCustomPoints(XPathNodeIterator oIteratorCustomPoints, IN2ProfileBuilder oN2ProfileBuilder)
        {
            while (oIteratorCustomPoints.MoveNext())
            {
                String strPointKey = oIteratorCustomPoints.Current.GetAttribute("PointKey", "");

                String strCustomPointName = oIteratorCustomPoints.Current.GetAttribute("PointReference", "");

                oN2ProfileBuilder.AddCustomPoint(strCustomPointName, strPointKey);
            }
        }

        #endregion
    }
}
