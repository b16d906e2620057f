/*
 * Overrides DoSerializeValue so that an item's value is written as an attribute named sNodeName on
 * oRootEl, using the text from the value's own Serialize method.
 */
using System.Xml;

using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Applications.Data.Serializers
{    
    // APD::ApplicationItem Serializer
    public class ApdApplicationItemSerializer : JALBERIO.FX.Applications.Data.Serializers5.ApdApplicationItemSerializer
    {
        public ApdApplicationItemSerializer() { }
        public ApdApplicationItemSerializer(string defaultName) : base(defaultName) { }

        protected override void DoSerializeValue(XmlDocument destDoc, XmlElement oRootEl, string sNodeName, IApplicationItem oAppItem)
        {
            // Items whose Value is null get no attribute at all.
            if (oAppItem.Value != null)
            {
                XmlUtility.AddAttribute(destDoc, oRootEl, sNodeName, oAppItem.Value.Serialize());
            }
        }
    }
}
