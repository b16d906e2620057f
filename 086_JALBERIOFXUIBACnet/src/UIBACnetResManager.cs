using System.Drawing;
using System.Resources;

using JALBERIO.Common.Items;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// The plug-in's icons and images (UIBACnetRes.resx), by name: the forms, the menu commands, the
    /// object templates and the FX items a BACnet object can link (points by direction, events,
    /// hardware objects by their object id). A name without an image gives null.
    /// </summary>
    internal static class UIBACnetResManager
    {
        private static ResourceManager m_oResManager = new ResourceManager("JALBERIO.FX.UI.BACnet.UIBACnetRes", typeof(UIBACnetResManager).Assembly);

        public static Icon RetriveIcon(string strName)
        {
            return m_oResManager.GetObject(strName) as Icon;
        }

        public static Image RetriveImage(string strName)
        {
            return m_oResManager.GetObject(strName) as Image;
        }

        public static Image RetriveImage(IFXBACnetItem oItem)
        {
            if (oItem is IFXBACnetItemExt)
                return RetriveImage(((IFXBACnetItemExt)oItem).ObjectInfo.ObjectId);
            if (oItem is IFXBACnetEvent)
                return RetriveImage("Event");
            if (oItem is IFXBACnetNetworkItem)
                return RetriveImage(((IFXBACnetNetworkItem)oItem).Direction == eDirection.Input ? "NetworkInput" : "NetworkOutput");
            return null;
        }
    }
}
