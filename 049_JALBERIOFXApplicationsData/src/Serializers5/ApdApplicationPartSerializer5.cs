/*
 * Defines the base type for serializers that turn one part of an application into an XML element.
 * It also defines the application profile serializer, which lists the network profile's items as
 * ApPoint elements under ApplicationProfile. Both SerializePart overloads of that serializer share
 * _serializePart. The overload that takes only a profile creates its own XmlDocument, so its
 * result belongs to that document.
 */
using System.Xml;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections;
using JALBERIO.Common.Network;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    #region ApdApplicationPartSerializer
    public abstract class ApdApplicationPartSerializer
    {
        public abstract XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication);
    }
    #endregion

    #region ApdApplicationProfileSerializer

    public class ApdApplicationProfileSerializer : ApdApplicationPartSerializer
    {
        protected const string XML_ELEM_APPPROFILE_ITEM = "ApPoint";
        protected const string XML_ELEM_PROFILE_DEFAULT = "ApplicationProfile";

        /// <summary>
        /// This overload is not an override and is not reachable through the abstract base type.
        /// </summary>
        public XmlElement SerializePart(INetworkProfile networkProfile)
        {
            XmlDocument destDoc = new XmlDocument();
            return _serializePart(destDoc, networkProfile);
        }

        public override XmlElement SerializePart(XmlDocument destDoc, IApplication oApplication)
        {
            // The network profile is assumed to be non-null; _serializePart reads it without a
            // check.
            INetworkProfile networkProfile = oApplication.NetworkProfile;
            return _serializePart(destDoc, networkProfile);
        }

        protected XmlElement InnerSerializeItem(XmlDocument destDoc, IApplicationItem item)
        {
            // A new item serializer is made for each item, always with the element name ApPoint.
            ApdApplicationItemSerializer itemSerializer = new ApdApplicationItemSerializer(XML_ELEM_APPPROFILE_ITEM);
            return itemSerializer.Serialize(destDoc, item);
        }

        private XmlElement _serializePart(XmlDocument destDoc, INetworkProfile networkProfile)
        {
            XmlElement oProfileEl = destDoc.CreateElement(XML_ELEM_PROFILE_DEFAULT);
            XmlElement oItemEl;

            // A null collection is skipped. Volatile items are always written before permanent
            // ones, each in enumeration order.
            if (networkProfile.VolatilesItems != null)
            {
                foreach (IApplicationItem oAppCfg in networkProfile.VolatilesItems)
                {
                    oItemEl = InnerSerializeItem(destDoc, oAppCfg);
                    XmlUtility.AppendNode(destDoc, oProfileEl, oItemEl);
                }
            }
            if (networkProfile.PermanentItems != null)
            {
                foreach (IApplicationItem oAppCfg in networkProfile.PermanentItems)
                {
                    oItemEl = InnerSerializeItem(destDoc, oAppCfg);
                    XmlUtility.AppendNode(destDoc, oProfileEl, oItemEl);
                }
            }

            return oProfileEl;
        }
    }
    #endregion
}
