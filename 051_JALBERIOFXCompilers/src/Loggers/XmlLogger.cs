/*
 * Builds an XML log of the compiled database under a COMPILIGLOG root and returns its markup as an
 * ASCII MemoryStream. GetLoggingInfo adds one Area element per top-level area through pLogXmlArea.
 * That method records the area's hex value, name and size, and adds a Tables element with one
 * Table per table. Each Table gets a Details element, filled either from the table's own Xml log
 * or from its '|'-separated Details strings. Sub-areas of extended areas are nested as Area
 * elements inside their parent's Area element.
 */
using System.Xml;
using JALBERIO.FX.Common.Database;
using System.IO;
using System.Xml.Serialization;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Application.Compiler;


namespace JALBERIO.FX.Compilers.Loggers
{
	/// <summary>
	/// Handles Xml logging capabilities
	/// </summary>
	public class XmlLogger:Logger
	{
		public XmlLogger(FwDatabase db) : base(db){}

		

		public override System.IO.Stream GetLoggingInfo( eLogFormat format )
		{
			XmlDocument oLog = new XmlDocument();
			// The root element is the parent of every top-level Area element.
			oLog.LoadXml("<COMPILIGLOG/>");
			XmlNode root = oLog.DocumentElement;
            
            foreach (DBArea area in this.m_Db.Areas)
                pLogXmlArea(oLog, area, root);

            // OuterXml is read only after all areas are appended, so it holds the whole tree; the
            // stream starts at position 0.
            return new System.IO.MemoryStream(System.Text.Encoding.ASCII.GetBytes(oLog.OuterXml));
        }

        private void pLogXmlArea(XmlDocument doc, DBArea area, XmlNode logNode)
        {
            XmlElement areaNode = XmlUtility.AddNode(doc, logNode, "Area", area.GetHexValue());
            areaNode.SetAttribute("Name", area.AreaType.ToString());
            areaNode.SetAttribute("Size", area.GetSize().ToString());
            XmlElement tables = XmlUtility.AddNode(doc, areaNode, "Tables");

            foreach (DBTable tbl in area.Tables)
            {
                XmlElement xTbl = XmlUtility.AddNode(doc, tables, "Table", tbl.GetHexValue());
                xTbl.SetAttribute("Name", tbl.TableType.ToString());
                xTbl.SetAttribute("Size", tbl.Size.ToString());

                XmlElement xDetails = XmlUtility.AddNode(doc, xTbl, "Details");

                if (tbl is ILogSource)
                {
                    ILogSource ls = (ILogSource)tbl;
                    System.IO.Stream logStream = ls.GetLoggingInfo(eLogFormat.Xml);
                    if (logStream != null)
                    {
                        string logTxt = "";
                        using (System.IO.StreamReader sr = new System.IO.StreamReader(logStream))
                        {
                            logTxt = sr.ReadToEnd();
                        }

                        // An empty or null log adds nothing. Otherwise the text must be
                        // well-formed XML, and its root is imported into this document before
                        // appending, because nodes owned by logDoc cannot be appended here
                        // directly.
                        if (!string.IsNullOrEmpty(logTxt))
                        {
                            XmlDocument logDoc = new XmlDocument();
                            logDoc.LoadXml(logTxt);
                            XmlUtility.AppendNode(
                                    doc,
                                    xDetails,
                                    doc.ImportNode(logDoc.DocumentElement, true));
                        }
                    }
                }
                else
                {
                    foreach (string s in tbl.Details)
                    {
                        string[] sArray = s.Split('|');
                        // For an entry "Id|0A1B", this adds a Detail element with text 0A1B,
                        // Name="Id" and Size="4".
                        XmlElement xDetail = XmlUtility.AddNode(doc, xDetails, "Detail", sArray[1]);
                        xDetail.SetAttribute("Name", sArray[0]);
                        xDetail.SetAttribute("Size", sArray[1].Length.ToString());
                    }
                }
            }
            
            // Passing areaNode as the parent places each sub-area's Area element alongside this
            // area's Tables element.
            if (area is DBExtendedArea)
                foreach (DBArea subArea in (area as DBExtendedArea).SubAreas)
                    pLogXmlArea(doc, subArea, areaNode);
        }
	}
}
