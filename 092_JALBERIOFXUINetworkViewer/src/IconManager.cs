/*
 * Maps network view items to 16x16 images for display. GetImage branches on the item's Type and,
 * for gateways, its SubType, both upper-cased so their case in the data doesn't matter, and takes
 * most images from embedded resources. Device images come instead from .ico files under the folder
 * given at construction and are cached per device name. Every non-null image passes through
 * GetBitmap16x16, so all share one size.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

namespace JALBERIO.FX.UI.NetworkViewer
{
    class IconManager
    {
        public IconManager(String strDevicesPath)
        {
            m_strDevicesPath = strDevicesPath;
        }

        /// <summary>
        /// Asks the icon for its 16x16 image. If the resulting icon reports any other size, it
        /// requests the 32x32 image and scales it with the Bitmap resize constructor, which always
        /// yields 16x16 whatever size that request returned. For example, an icon whose best match
        /// comes back as 32x32 fails the check and is halved.
        /// </summary>
        public static Bitmap GetBitmap16x16(Icon oIcon)
        {
            Icon oResizedIcon = new Icon(oIcon, new Size(16, 16));
            if (oResizedIcon.Width == 16 && oResizedIcon.Height == 16)
                return oResizedIcon.ToBitmap();

            Icon oIcon32x32 = new Icon(oIcon, new Size(32, 32));
            Bitmap oBitmap32x32 = oIcon32x32.ToBitmap();
            Bitmap oBitmap16x16 = new Bitmap(oBitmap32x32, 16, 16);

            return oBitmap16x16;
        }


        /// <summary>
        /// Returns null when Type or SubType matches no case, or for a SYS91 gateway whose Device
        /// string is in neither the DX pair nor the TC pair.
        /// </summary>
        public Image GetImage(NetworkViewItem oNetworkViewItem)
        {
            Image image = null;

            switch (oNetworkViewItem.Type.ToUpper())
            {
                case "GATEWAY":
                    // Gateway items must be GatewayNetworkItem instances, or the casts below throw
                    // InvalidCastException. Device comparisons are exact and case-sensitive,
                    // unlike Type and SubType.
                    switch (oNetworkViewItem.SubType.ToUpper())
                    {
                        case "SYS91":
                            // Both device checks run one after the other. Because Device holds one
                            // value, at most one of them can assign the image.
                            if (((GatewayNetworkItem)(oNetworkViewItem)).Device == "DX" | ((GatewayNetworkItem)(oNetworkViewItem)).Device == "DX-9100")
                            {
                                if (((GatewayNetworkItem)(oNetworkViewItem)).Enable)
                                    image = GetBitmap16x16(Resources.dx_gateway);
                                else
                                    image = GetBitmap16x16(Resources.dx_disable);
                            }

                            if (((GatewayNetworkItem)(oNetworkViewItem)).Device == "TC" | ((GatewayNetworkItem)(oNetworkViewItem)).Device == "TC-9100")
                            {
                                if (((GatewayNetworkItem)(oNetworkViewItem)).Enable)
                                    image = GetBitmap16x16(Resources.tc_gateway);
                                else
                                    image = GetBitmap16x16(Resources.tc_disable);
                            }

                            break;

                        case "N2OPEN":
                            if (((GatewayNetworkItem)(oNetworkViewItem)).Enable)
                                image = GetBitmap16x16(Resources.n2open_gateway);
                            else
                                image = GetBitmap16x16(Resources.n2_disable);
                            break;

                        // Plain N2 gateways reuse the N2Open images for both enabled and disabled
                        // states.
                        case "N2":
                            if (((GatewayNetworkItem)(oNetworkViewItem)).Enable)
                                image = GetBitmap16x16(Resources.n2open_gateway);
                            else
                                image = GetBitmap16x16(Resources.n2_disable);
                            break;

                        // FX gateways get the same image whether or not they are enabled.
                        case "FX":
                            image = GetBitmap16x16(Resources.Gateway);

                            break;
                    }
                    break;


                case "FXDEVICE":
                    // SubType is used as both the device folder name and the icon file name. A
                    // missing file gives a null image.
                    image = pGetDeviceImage(oNetworkViewItem.SubType);
                    break;

                case "XTXP":
                    image = GetBitmap16x16(Resources.XTXP);
                    break;

                case "IOM":
                    // IOM items are expected to be IomNetworkItem. For any other class, the
                    // as-cast gives null and reading Enable throws NullReferenceException.
                    if ((oNetworkViewItem as IomNetworkItem).Enable)
                        image = GetBitmap16x16(Resources.Iom);
                    else
                        image = GetBitmap16x16(Resources.Iom_Disabled);
                    break;

            }
            return image;
        }

        #region Privates

        /// <summary>
        /// Creates the cache lazily on the first call. On a cache miss it builds the path
        /// devices-folder\name\name.ico, so the name "ABC" gives &lt;folder&gt;\ABC\ABC.ico. A
        /// missing file returns null without caching, so the disk is checked again on the next
        /// call.
        /// </summary>
        private Image pGetDeviceImage(string strDeviceName)
        {
            String strPath;

            if (m_oDeviceImagesDictionary == null)
            {
                m_oDeviceImagesDictionary = new Dictionary<string, Bitmap>();
            }
            else
            {
                if (m_oDeviceImagesDictionary.ContainsKey(strDeviceName))
                {
                    // Every caller gets the same Bitmap object for a given name, so disposing a
                    // returned image affects every later lookup.
                    return m_oDeviceImagesDictionary[strDeviceName];
                }
            }

            strPath = Path.Combine(m_strDevicesPath, strDeviceName + "\\" + strDeviceName + ".ico");
            Bitmap oBitmap = null;
            if (File.Exists(strPath))
            {
                Icon oIcon = new Icon(strPath);
                oBitmap = GetBitmap16x16(oIcon);
                // The key can't exist yet, because a cached name returns earlier, so Add does not
                // throw here.
                m_oDeviceImagesDictionary.Add(strDeviceName, oBitmap);
            }

            return oBitmap;
        }


        #endregion
        #region Private Data

        private Dictionary<String, Bitmap> m_oDeviceImagesDictionary = null;
        private String m_strDevicesPath = null;
        #endregion

    }
}
