/*
 * Builds a SYS91 point's attributes from the enabled Item elements of its XML. It also merges in
 * attributes from another collection by key, keeping any existing entries.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System.Xml;

    internal class Sys91GwAttributes : BaseGwAttributes
    {
        # region Data members

        // Constructor:
        // ===========
        internal Sys91GwAttributes(IGwPoint oGwPoint):base(oGwPoint)
        {
        }

        // Build:
        // =====
        public override void Build(XmlNode oXmlNode)
        {
            // Only Item children whose Enable child has the text 1 are read, and disabled items
            // are dropped entirely.
            XmlNodeList oXmlNodeListPoints = oXmlNode.SelectNodes("Item[Enable=\"1\"]");

            foreach (XmlNode oXmlNodeItem in oXmlNodeListPoints)
            {
                IGwAttribute oGwAttribute = new Sys91GwAttribute(oXmlNodeItem, m_oGwPoint);
                // Two items whose names differ only in case give the same key, and Dictionary.Add
                // then throws.
                m_oDictAttributes.Add(oGwAttribute.Key, oGwAttribute);
            }
        }

        // Merge:
        // =====
        public override void Merge(IGwAttributes oGwAttributes)
        {
            foreach (IGwAttribute oGwAttribute in oGwAttributes)
            {
                IGwAttribute oGwAttributeInThis = GetItem(oGwAttribute.Key);

                // If attribute does not exists in destination: adds it.
                if (oGwAttributeInThis == null)
                {
                    // The same attribute instance is added, so it stays shared with the source
                    // collection and its GwPoint still refers to the source point.
                    m_oDictAttributes.Add(oGwAttribute.Key, oGwAttribute);
                }
            }
        }

        # endregion
    }
}
