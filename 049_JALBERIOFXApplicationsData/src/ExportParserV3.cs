/*
 * Reads the Export section of a configuration document into a firmware database builder. Parse
 * takes the Device and FWVersion values under the Configuration root, reports progress, and passes
 * the Export elements to pParseExport. pParseExport creates the database and then sends each child
 * of the first Export element through pSetStream. pSetStream picks one of three handlers by the
 * builder's database format. Each handler maps the child's Description attribute to a table type
 * with pGetTableType and adds the stream as a table; the Intermediate handler also accepts named
 * areas. In the Standalone and Distributed formats an unknown description raises
 * FileFormatException.
 */
using System;
using System.Xml.XPath;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Exceptions;

using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Class that parses the Export. section of an XML file.
    /// </summary>
    public class ExportParserV3 : ISectionParser
    {
        #region ISectionParser Members

        /// <summary>
        /// Marks this parser as the handler for the Export section; the two version properties
        /// below give the document version range it declares.
        /// </summary>
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.Export; }
        }

        public Version FromVersion
        {
            // Lowest document version this parser declares.
            get { return new Version(3, 0, 0); }
        }

        public Version ToVersion
        {
            // Every component is Int32.MaxValue, so the declared range has no practical upper
            // bound.
            get { return new Version(Int32.MaxValue, Int32.MaxValue, Int32.MaxValue); }
        }

        public void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose IFwDatabaseBuilder, the parser returns without
            // reading the document or raising the progress event.
            IFwDatabaseBuilder oFwDBBuilder = oUnknownBuilder.QueryInterface<IFwDatabaseBuilder>();
            if (oFwDBBuilder == null)
            {
                return;
            }

            XPathNavigator oXPathNavigator = oXPathDocument.CreateNavigator();

            // Device and FWVersion are read as child elements of the Configuration element that
            // sits directly below the document root.
            XPathNavigator oNavigatorConfiguration = oXPathNavigator.SelectSingleNode("Configuration");

            String strDeviceID = Utility.GetXmlElementValue(oNavigatorConfiguration, "Device");
            String strFWVersion = Utility.GetXmlElementValue(oNavigatorConfiguration, "FWVersion");

            if (oParseEventHandler != null)
            {
                oParseEventHandler.HandleEvent(eParseEvent.PARSING_EXPORT, 1);
            }

            // Select returns every Export child of Configuration, but pParseExport advances the
            // iterator only once, so only the first Export element is read.
            XPathNodeIterator oIteratorExport = oNavigatorConfiguration.Select("Export");
            pParseExport(oFwDBBuilder, oIteratorExport, strDeviceID, strFWVersion);
            oIteratorExport = null;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Parse each file in the Export section of the XML config file and add it/them in the FWDatabase.
        /// </summary>
        /// <param name="oFwDBBuilder"></param>
        /// <param name="oIteratorExport"></param>
        /// <param name="strDeviceID"></param>
        /// <param name="strFWVersion"></param>
        private void pParseExport(IFwDatabaseBuilder oFwDBBuilder, XPathNodeIterator oIteratorExport, String strDeviceID, String strFWVersion)
        {
            // The database is created before any stream is added. A missing or empty Export
            // element still leaves a database for this device and firmware version registered with
            // the builder.
            oFwDBBuilder.AddFwDatabase(strDeviceID, strFWVersion);

            IFwDatabase oDb = oFwDBBuilder.GetResult();

            String strCurrentDescription = "";
            String strCurrentStream = "";
            String strCurrentPosition = "";
            if (oIteratorExport != null)
            {
                if (oIteratorExport.MoveNext())
                {
                    XPathNavigator oNavigator = oIteratorExport.Current;
                    // The navigator moves down onto the children of Export, and each child is one
                    // stream. A missing Description or Position attribute is read as an empty
                    // string, which pGetTableType treats as an unknown description.
                    if (oNavigator.MoveToFirstChild())
                    {
                        strCurrentDescription = oNavigator.GetAttribute("Description", "");
                        strCurrentPosition = oNavigator.GetAttribute("Position", "");
                        // The child's InnerXml is taken as the stream; for an element that holds
                        // only text, this is that text.
                        strCurrentStream = oNavigator.InnerXml;
                        pSetStream(oFwDBBuilder, strCurrentDescription, strCurrentPosition, strCurrentStream);

                        // The first child is handled before the loop because MoveToFirstChild has
                        // already put the navigator on it. MoveToNext then walks the remaining
                        // siblings in document order.
                        while (oNavigator.MoveToNext())
                        {
                            strCurrentDescription = oNavigator.GetAttribute("Description", "");
                            strCurrentPosition = oNavigator.GetAttribute("Position", "");
                            strCurrentStream = oNavigator.InnerXml;
                            pSetStream(oFwDBBuilder, strCurrentDescription, strCurrentPosition, strCurrentStream);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Dispatches on the builder's database format. Only the Distributed format uses Position,
        /// and a format other than the three listed cases adds nothing for this stream.
        /// </summary>
        private void pSetStream(IFwDatabaseBuilder oFwDBBuilder, String sDescription, String sPosition, String sHexStream)
        {
            switch ( oFwDBBuilder.GetDBFormat() )
            {
                case JALBERIO.Common.Types.eCDBApplicationFormat.Distributed:
                    pSetStreamInDistributedDB(oFwDBBuilder, sDescription, sPosition, sHexStream);
                    break;

                case JALBERIO.Common.Types.eCDBApplicationFormat.Intermediate:
                    pSetStreamInIntermediateDB(oFwDBBuilder, sDescription, sHexStream);
                    break;

                case JALBERIO.Common.Types.eCDBApplicationFormat.Standalone:
                    pSetStreamInStandaloneDB(oFwDBBuilder, sDescription, sHexStream);
                    break;
            }
        }

        /// <summary>
        /// Adds one stream to a Standalone database. Unknown descriptions are rejected, a header
        /// stream is split in two, and every other stream becomes a table of the mapped type.
        /// </summary>
        private void pSetStreamInStandaloneDB(IFwDatabaseBuilder oFwDBBuilder, String sDescription, String sHexStream)
        {
            JALBERIO.Common.Application.Compiler.eDBTable oDBTableType = pGetTableType(sDescription);

            switch (oDBTableType)
            {
                // END_OF_LIST is what pGetTableType returns for an unrecognised description, so
                // the stream is rejected instead of added.
                case JALBERIO.Common.Application.Compiler.eDBTable.END_OF_LIST:
                    throw new FileFormatException("Export section has an invalid format");

                case JALBERIO.Common.Application.Compiler.eDBTable.Header:
                    // The header stream holds the Header table in its first 40 characters and the
                    // Pointers table in the rest. For example, a 100-character stream gives
                    // characters 0 to 39 to Header and the remaining 60 to Pointers. A stream
                    // shorter than 40 characters makes Substring throw
                    // ArgumentOutOfRangeException.
                    oFwDBBuilder.AddTable(JALBERIO.Common.Application.Compiler.eDBTable.Header, sHexStream.Substring(0, 40));
                    oFwDBBuilder.AddTable(JALBERIO.Common.Application.Compiler.eDBTable.Pointers, sHexStream.Substring(40));
                    break;

                default:
                    oFwDBBuilder.AddTable(oDBTableType, sHexStream);
                    break;
            }
        }

        /// <summary>
        /// Adds one stream to an Intermediate database. Unlike the other two formats, a description
        /// that is not a known table is tried as an area name instead of being rejected.
        /// </summary>
        private void pSetStreamInIntermediateDB(IFwDatabaseBuilder oFwDBBuilder, String sDescription, String sHexStream)
        {
            JALBERIO.Common.Application.Compiler.eDBTable oDBTableType = pGetTableType(sDescription);

            switch (oDBTableType)
            {
                case JALBERIO.Common.Application.Compiler.eDBTable.Header:
                    // Uses the same 40-character split between Header and Pointers as the
                    // Standalone format.
                    oFwDBBuilder.AddTable(JALBERIO.Common.Application.Compiler.eDBTable.Header, sHexStream.Substring(0, 40));
                    oFwDBBuilder.AddTable(JALBERIO.Common.Application.Compiler.eDBTable.Pointers, sHexStream.Substring(40));
                    break;

                case JALBERIO.Common.Application.Compiler.eDBTable.END_OF_LIST:
                    // pGetAreaType compares case-sensitively, and a description that matches no
                    // area still reaches AddArea as eDBArea.none.
                    JALBERIO.Common.Application.Compiler.eDBArea oDBAreaType = pGetAreaType(sDescription);
                    oFwDBBuilder.AddArea(oDBAreaType, sHexStream);
                    break;

                default:
                    oFwDBBuilder.AddTable(oDBTableType, sHexStream);
                    break;
            }

        }

        /// <summary>
        /// Adds the stream described by the given description to a distributed database.
        /// </summary>
        /// <param name="oFwDBBuilder"></param>
        /// <param name="sDescription"></param>
        /// <param name="sPosition"></param>
        /// <param name="sHexStream"></param>
        private void pSetStreamInDistributedDB(IFwDatabaseBuilder oFwDBBuilder, String sDescription, String sPosition, String sHexStream)
        {
            // Unknown descriptions are rejected here the same way as in the Standalone format, but
            // the header stream is added whole rather than split.
            JALBERIO.Common.Application.Compiler.eDBTable oDBTableType = pGetTableType(sDescription);
            switch (oDBTableType)
            {
                case JALBERIO.Common.Application.Compiler.eDBTable.END_OF_LIST:
                    throw new FileFormatException("Export section has an invalid format");

                case JALBERIO.Common.Application.Compiler.eDBTable.SLAVE_APPLICATION_TABLE:
                    // For slave application tables the key combines the table type with the
                    // element's Position attribute, whereas every other table is added by its type
                    // alone.
                    JALBERIO.Common.Application.Compiler.ITableKey oKey = DatabaseFactory.CreateTableKey(oDBTableType, sPosition);
                    oFwDBBuilder.AddTable(oKey, sHexStream);
                    break;

                default:
                    oFwDBBuilder.AddTable(oDBTableType, sHexStream);
                    break;
            }
        }

        /// <summary>
        /// Maps an area description to an area type by exact, case-sensitive comparison. Any other
        /// text, including an empty string, yields eDBArea.none.
        /// </summary>
        private JALBERIO.Common.Application.Compiler.eDBArea pGetAreaType(String sDescription)
        {
            JALBERIO.Common.Application.Compiler.eDBArea oDBAreaType = JALBERIO.Common.Application.Compiler.eDBArea.none;

            if (sDescription == "ExtendedArea")
            {
                oDBAreaType = JALBERIO.Common.Application.Compiler.eDBArea.EXTENDED_AREA;
            }
            else if (sDescription == "GlobalDescriptorsArea")
            {
                oDBAreaType = JALBERIO.Common.Application.Compiler.eDBArea.GLOBAL_DESCRIPTORS_AREA;
            }
            else if (sDescription == "GlobalFixedArea")
            {
                oDBAreaType = JALBERIO.Common.Application.Compiler.eDBArea.GLOBAL_FIXED_AREA;
            }
            else if (sDescription == "GlobalVariableArea")
            {
                oDBAreaType = JALBERIO.Common.Application.Compiler.eDBArea.GLOBAL_VARIABLE_AREA;
            }

            return oDBAreaType;
        }

        /// <summary>
        /// Maps a Description attribute to a table type regardless of letter case. Unrecognised
        /// text yields END_OF_LIST, which the callers use as the marker for a description that is
        /// not a table.
        /// </summary>
        private JALBERIO.Common.Application.Compiler.eDBTable pGetTableType(String sDescription)
        {
            JALBERIO.Common.Application.Compiler.eDBTable oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.END_OF_LIST;

            // ToLower uses the current culture, so 'Objects Table' and 'OBJECTS TABLE' both match
            // the lowercase label 'objects table'.
            String sDesLower = sDescription.ToLower();
            switch (sDesLower)
            {
                case ("header of application"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.Header;
                    break;
                case ("objects table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.Objects;
                    break;
                case ("nv definition table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.NV;
                    break;
                case ("cp definition table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.CP;
                    break;
                case ("n2 points table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.N2;
                    break;
                case ("lon table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.LON;
                    break;
                case ("cp values table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.CPValues;
                    break;
                // The labels 'remote display', 'local display' and 'mc/slaves displays table' all
                // map to MC_SLAVES_DISPLAYS_TABLE, so all three reach the builder with the same
                // table type.
                case ("remote display"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.MC_SLAVES_DISPLAYS_TABLE;
                    break;
                case ("local display"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.MC_SLAVES_DISPLAYS_TABLE;
                    break;
                case ("n2 table extended"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.N2_TABLE_EXTENDED;
                    break;
                case ("mc application table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.MODULATING_CONTROL_APPLICATION;
                    break;
                case ("resources table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.RESOURCE_TABLE;
                    break;
                case ("events table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.Events;
                    break;
                case ("mc/slaves displays table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.MC_SLAVES_DISPLAYS_TABLE;
                    break;
                case ("bacnet table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.BACnet;
                    break;
                case ("slave application table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.SLAVE_APPLICATION_TABLE;
                    break;
                case ("trends table"):
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.Trends;
                    break;
                case "web table":
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.Web;
                    break;
                default:
                    // The default case repeats the initial value, so an unmatched description
                    // returns END_OF_LIST.
                    oDBTableType = JALBERIO.Common.Application.Compiler.eDBTable.END_OF_LIST;
                    break;
            }

            return oDBTableType;
        }

        #endregion
    }
}
