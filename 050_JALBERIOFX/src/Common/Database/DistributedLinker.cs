/*
 * Links a distributed database into one "Export" XML element whose children are numbered in output
 * order. The header section joins seven tables of the Distributed area. Next come optional
 * extended N2 and BACnet sections, the MC application table and one section per slave application
 * table. Resources, events, trends, displays and web sections follow, each only when its area has
 * data.
 */
using JALBERIO.Common.Application.Compiler;
using System.Xml;

namespace JALBERIO.FX.Common.Database
{
    public class DistributedLinker : Linker
    {
        public DistributedLinker(FwDatabase db)
            : base(db)
        {
        }

        public override XmlNode Link()
        {
            XmlDocument doc = new XmlDocument();
            XmlNode exportNode = doc.CreateNode(XmlNodeType.Element, "Export", "");
            // Pre-incremented for each node actually added, so positions run 1, 2, 3… with no gaps
            // when sections are skipped.
            int position = 0;

            // Hex for all seven tables goes into a single node, in this order. GetHexValue gives
            // an empty string for any table the area lacks.
            AddInnerNode(doc, exportNode, "Header", "Header of Application", ++position, eDBArea.Distributed,
                new eDBTable[] { eDBTable.Header, eDBTable.Pointers, eDBTable.Descriptor, eDBTable.Strings, eDBTable.GlobalObject, eDBTable.N2, eDBTable.Struct });

            IDBArea extendedArea = m_Db.GetArea(eDBArea.DistributedExtended);
            DBTable oTable;
            // The extended area may be absent. Its tables get a section only when present and
            // non-empty.
            if (extendedArea != null)
            {
                oTable = (DBTable)extendedArea.GetTable(eDBTable.ExtendedN2);
                if (oTable != null && oTable.Size > 0)
                {
                    AddInnerNode(doc, exportNode, "Section", "N2 TABLE EXTENDED", ++position, oTable);
                }
                oTable = (DBTable)extendedArea.GetTable(eDBTable.BACnet);
                if (oTable != null && oTable.Size > 0)
                {
                    AddInnerNode(doc, exportNode, "Section", "BACnet TABLE", ++position, oTable);
                }
            }

            AddInnerNode(doc, exportNode, "Section", "MC Application Table", ++position, eDBArea.Applications, eDBTable.MCApplication);

            DBArea appArea = (DBArea)m_Db.GetArea(eDBArea.Applications);
            // Only tables after index 0 are written as slave tables. The one before them goes out
            // through the MCApplication section above.
            if (appArea != null && appArea.Tables.Count > 1)
            {
                for (int i = 1; i < appArea.Tables.Count; i++)
                {
                    DBTable slaveTable = appArea.Tables[i];
                    AddInnerNode(doc, exportNode, "Section", "Slave Application Table", ++position, slaveTable);
                }
            }

            // A non-empty area gets a section. Empty ones are left out entirely and take no
            // position number.
            if (m_Db.GetArea(eDBArea.Resources).GetSize() > 0)
            {
                AddInnerNode(doc, exportNode, "Section", "Resources Table", ++position, eDBArea.Resources,
                    new eDBTable[] { eDBTable.ResourceHeader, eDBTable.ResourceStrings, eDBTable.ResourceImages, eDBTable.ResourceFonts });
            }

            if (m_Db.GetArea(eDBArea.Events).GetSize() > 0)
            {
                AddInnerNode(doc, exportNode, "Section", "Events Table", ++position, eDBArea.Events,
                    new eDBTable[] { eDBTable.Alarms, eDBTable.Events, eDBTable.EventMessages, eDBTable.EventsExtended });
            }

            if (m_Db.GetArea(eDBArea.Trends).GetSize() > 0)
            {
                AddInnerNode(doc, exportNode, "Section", "Trends Table", ++position, eDBArea.Trends,
                    new eDBTable[] { eDBTable.Trends_Header, eDBTable.TrendsChannels, eDBTable.TrendsIndex, eDBTable.Trends, eDBTable.TrendsBuffer, eDBTable.TrendsData });
            }

            if (m_Db.GetArea(eDBArea.Displays).GetSize() > 0)
            {
                AddInnerNode(doc, exportNode, "Section", "MC/Slaves Displays Table", ++position, eDBArea.Displays, eDBTable.DisplaySchneider);
            }

            if (m_Db.GetArea(eDBArea.Web).GetSize() > 0)
            {
                AddInnerNode(doc, exportNode, "Section", "Web Table", ++position, eDBArea.Web, eDBTable.Web);
            }

            return exportNode;
        }
    }
}
