/*
 * Base for linkers that turn an FwDatabase into XML. Subclasses put their section order in Link,
 * and the AddInnerNode overloads append one element. Each element carries its hex content plus
 * Position and Description attributes, taken from an area table, a list of area tables joined in
 * order, or a given table.
 */
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Xml;
using System.Xml;

namespace JALBERIO.FX.Common.Database
{
    public abstract class Linker
    {
        protected FwDatabase m_Db;
        public abstract XmlNode Link();

        public Linker(FwDatabase db)
        {
            m_Db = db;
        }

        protected void AddInnerNode(XmlDocument doc, XmlNode oParentNode, string name, string description, int position, eDBArea areaType, eDBTable tableType)
        {
            string area = m_Db.GetHexValue(areaType, tableType);
            XmlUtility.AddNode(doc, oParentNode, name, area, new string[] { "Position=" + position, "Description=" + description });
        }

        protected void AddInnerNode(XmlDocument doc, XmlNode oParentNode, string name, string description, int position, eDBArea areaType, eDBTable[] tableTypes)
        {
            string area = "";
            foreach (eDBTable t in tableTypes)
            {
                // Joined in array order, so the order of the table types sets the byte order
                // inside the node.
                area += m_Db.GetHexValue(areaType, t);
            }
            XmlUtility.AddNode(doc, oParentNode, name, area, new string[] { "Position=" + position, "Description=" + description });
        }

        protected void AddInnerNode(XmlDocument doc, XmlNode oParentNode, string name, string description, int position, DBTable oTable)
        {
            string area = oTable.GetHexValue();
            XmlUtility.AddNode(doc, oParentNode, name, area, new string[] { "Position=" + position, "Description=" + description });
        }
    }
}
