using System;
using System.Xml;
using System.Collections.Generic;
using JALBERIO.Common;
using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
#if FULL
using JALBERIO.FX.Common.Types;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Devices.Network.N2;
#else
using JALBERIO.FX.Common;
#endif

namespace JALBERIO.FX.Profiles.N2
{
    /// <summary>
    /// A profile builder for N2
    /// </summary>
    public class N2ProfileBuilder
    {
        #region Constants

        #region XML Nodes Path

        /// <summary>
        /// //Configuration/NetworkProfiles/N2Profile. The N2Profile node of the configuration
        /// containing all N2Profile informations.
        /// </summary>
        public const string XML_N2PROFILE_FULL = "//Configuration/NetworkProfiles/N2Profile";

        #endregion

        #region XML Nodes

        /// <summary>
        /// A N2Profile node in a N2 profile node
        /// containing information about a single profile.
        /// </summary>
        public const string XML_N2PROFILE = "N2Profile";

        /// <summary>
        /// A Region node
        /// containing information about a region.
        /// </summary>
        public const string XML_N2REGION = "Region";

        #endregion

        #endregion

        #region Fields

        private string _deviceName = String.Empty;
        private string _firmware = String.Empty;

        #endregion

        #region Create and Destroy
        /// <summary>
        /// Initializes a new instance of the <see cref="N2ProfileBuilder"/> class.
        /// </summary>
        /// <param name="deviceName">Name of the device.</param>
        /// <param name="firmware">The firmware.</param>
        public N2ProfileBuilder(string deviceName, string firmware)
        {
            _deviceName = deviceName;
            _firmware = firmware;
        }

        public N2ProfileBuilder()
        {
        }
        #endregion

        public string DeviceName
        {
            get { return _deviceName; }
        }

        public string FirmwareVersion
        {
            get { return _firmware; }
        }

        #region Public Methodes

        /// <summary>
        /// Build a N2 Profile from a network profile.
        /// </summary>
        /// <param name="networkProfile">Profile retrieved from device.</param>
        /// <returns>The N2 profile built.</returns>
        public IN2Profile Build(INetworkProfile networkProfile)
        {
            IN2Profile profile = new N2Profile();
            FastMap(networkProfile, profile);
            return profile;
        }

        /// <summary>
        /// Build a N2 Profile from xml node.
        /// </summary>
        /// <param name="networkProfile">Profile retrieved from device.</param>
        /// <param name="element">XmlElement containing N2 profile infomations.</param>
        /// <returns>The N2 profile built.</returns>
        /// <exception cref="JALBERIO.Common.Exceptions.N2Exception">
        /// Raised if XmlElement parameter is null
        /// </exception>
        public IN2Profile Build(INetworkProfile networkProfile, XmlElement element)
        {
            IN2Profile profile = new N2Profile();
            if (element == null)
                throw new N2Exception("XmlElement parameter cannot be null");

            InnerBuild(networkProfile, profile, element);
            return profile;
        }

        /// <summary>
        /// Save a profiles into an XML file.
        /// </summary>
        /// <param name="n2Profile">The profile to save.</param>
        /// <returns>The document saved.</returns>
        public virtual XmlNode Save(IN2Profile n2Profile)
        {
            if (n2Profile == null)
                return null;

            XmlDocument doc = new XmlDocument();
            XmlNode n2ProfileNode, regionNode, pointNode;
            XmlAttribute attr;
            bool someItemFound = false;
            IN2Point p;

            n2ProfileNode = doc.CreateNode(XmlNodeType.Element, XML_N2PROFILE, "");

            foreach (IN2Region regionItem in n2Profile.Regions)
            {
                regionNode = n2ProfileNode.AppendChild(doc.CreateNode(XmlNodeType.Element, XML_N2REGION, ""));
                attr = regionNode.Attributes.Append(doc.CreateAttribute("ID"));
                attr.Value = ((int)regionItem.Index).ToString();
                foreach (IN2Point pointItem in regionItem.Points)
                {
                    p = pointItem;
                    if (((N2Point)p).OnTheNetwork)
                    {
                        someItemFound = true;
                        pointNode = regionNode.AppendChild(doc.CreateNode(XmlNodeType.Element, "Point", ""));
                        attr = pointNode.Attributes.Append(doc.CreateAttribute("Number"));
                        attr.Value = p.ObjectNumber.ToString();
                        attr = pointNode.Attributes.Append(doc.CreateAttribute("SName"));
                        attr.Value = p.ShortName;
                        attr = pointNode.Attributes.Append(doc.CreateAttribute("LName"));
                        attr.Value = p.LongName;
                        attr = pointNode.Attributes.Append(doc.CreateAttribute("PointKey"));
                        attr.Value = ((N2Point)p).PointKey;
                    }
                }
            }
            return n2ProfileNode;
        }
        #endregion
        #region Virtual and protected methodes
        /// <summary>
        /// Build a N2 Profile from a NetworkProfile object.
        /// </summary>
        /// <param name="networkProfile">The Network profile object.</param>
        /// <param name="profile">The N2 profile to build.</param>
        protected void FastMap(INetworkProfile networkProfile, IN2Profile profile)
        {
            int i;
            pBuildRegionCapabilities(profile);
            for (i = 0; i < ((NetworkProfile)networkProfile).NVs.Count; i++)
                pAddPoint(profile, ((NetworkProfile)networkProfile).NVs[i], true);
            for (i = 0; i < ((NetworkProfile)networkProfile).CPs.Count; i++)
                pAddPoint(profile, ((NetworkProfile)networkProfile).CPs[i], true);
        }

        /// <summary>
        /// Build a N2 Profile from xml node.
        /// </summary>
        /// <param name="networkProfile">Profile retrieved from device.</param>
        /// <param name="profile">N2 Profile</param>
        /// <param name="element">XmlElement containing N2 profile infomations.</param>
        /// <returns>True if points are missing. False if all points were found.</returns>
        protected virtual bool InnerBuild(INetworkProfile networkProfile, IN2Profile profile, XmlElement element)
        {
            XmlAttributeCollection atts;
            XmlNodeList regionList;
            IN2Region region;
            IN2Point point;
            int r, p;
            bool someItemMissed = false;

            pBuildRegionCapabilities(profile);

            regionList = element.SelectNodes(XML_N2REGION);
            if (regionList != null)
            {
                for (r = 0; r < regionList.Count; r++)
                {
                    if (regionList[r].HasChildNodes)
                    {
                        atts = regionList[r].Attributes;
                        region = (N2Region)((N2Profile)profile).GetRegionFromIndex((N2Types)System.Convert.ToInt16(atts["ID"].InnerText));
                        for (p = 0; p < regionList[r].ChildNodes.Count; p++)
                        {
                            atts = regionList[r].ChildNodes[p].Attributes;
                            try
                            {
                                // Retrieve Item from the network profile.
                                INetworkItem item = ((NetworkProfile)networkProfile).RetrieveItem(atts["PointKey"].Value);

                                if (item != null)
                                {
                                    // Check if with firmware configuration item can be exposed on the current region.
                                    bool couldImport = false;
                                    // An output item that is not a structure may be exposed in another region supported by the configuration
                                    if ((int)(region.Index) == ((NetworkItem)item).Type.TypeInfo.N2NativeRegion)
                                        couldImport = true;
                                    else if (item.Direction == eDirection.Output && !(item.Type is IStructType))
                                    {
                                        XmlConfigurationN2Profile config = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
                                        string[] regionsCompati = config.GetRegionSupportedByItem(item);
                                        if (regionsCompati != null)
                                        {
                                            for (int d = 0; d < regionsCompati.Length; d++)
                                            {
                                                if (String.Compare(regionsCompati[d], region.Name, true) == 0)
                                                {
                                                    couldImport = true;
                                                    break;
                                                }
                                            }
                                        }
                                        else
                                            couldImport = false;
                                    }

                                    // Expose Item into N2 Profile.
                                    if (couldImport)
                                    {
                                        point = new N2Point(item)
                                        {
                                            Region = region,
                                            ShortName = atts["SName"].Value,
                                            LongName = atts["LName"].Value,
                                            ObjectNumber = Convert.ToUInt16(atts["Number"].Value),
                                            OnTheNetwork = true
                                        };
                                        region.AddPoint(point);
                                    }
                                }
                                else
                                    someItemMissed = true;
                            }
                            catch
                            {
                                continue;
                            }
                        }
                    }
                }
            }
            return someItemMissed;
        }
        #endregion

        #region Private Methodes

        /// <summary>
        /// This function adds an item into the N2 region.
        /// </summary>
        /// <param name="n2Profile"></param>
        /// <param name="item"></param>
        private void pAddPoint(IN2Profile n2Profile, INetworkItem item, bool onTheNetwork)
        {
            if (item.Type is IStructType)
            {
                // Retrieve List of items to expose into N2 profile.
                XmlConfigurationN2Profile config = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
                XmlNode structNode = config.GetNodeStructuredItem(Convert.ToString(item.Type.NumericID));
                if (structNode != null)
                {
                    XmlElement currentNode = null;
                    for (int i = 0; i < ((IStructItem)item).Fields.Count; i++)
                    {
                        currentNode = (XmlElement)structNode.SelectSingleNode("descendant::Field[@Name='" + ((IStructItem)item).Fields[i].Name + "']");
                        if (currentNode != null)
                            pAddPoint(n2Profile, (NetworkItem)((IStructItem)item).Fields[i], currentNode.Attributes["OnTheNetwork"].Value == "0" ? false : true);
                    }
                }
            }
            else
            {
                if (onTheNetwork)
                {
                    // Check if it is possible to exposed item into the current region.
                    IN2Region region = (N2Region)((N2Profile)n2Profile).GetRegionFromIndex((N2Types)(((NetworkItem)item).Type.TypeInfo.N2NativeRegion));
                    if (region.RegionCapabilities != null)
                    {
                        if (region.NumberOfPoints >= region.RegionCapabilities.MaxPointsSupported)
                            onTheNetwork = false;
                    }

                    if (onTheNetwork)
                    {
                        IN2Point point = new N2Point(item)
                        {
                            Region = region,
                            OnTheNetwork = onTheNetwork,
                            ObjectNumber = Convert.ToUInt16((region.NumberOfPoints)),
                        };
                        region.AddPoint(point);
                        ((N2Point)point).ShortName = Utility.CalculateShortNameUnique(n2Profile, point.Item, ((N2Point)point).PointKey);
                        ((N2Point)point).LongName = Utility.CalculateLongNameUnique(n2Profile, ((NetworkItem)point.Item).CompleteName, ((N2Point)point).PointKey);
                    }
                }
            }
        }

        /// <summary>
        /// This private method initializes region capability objects.
        /// </summary>
        private void pBuildRegionCapabilities(IN2Profile profile)
        {
            XmlConfigurationN2Profile config = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);

            // For each region build region capability object.
            foreach (IN2Region region in profile.Regions)
            {
                IN2RegionCapabilities rc = new N2RegionCapabilities(config.GetMaxPointIntoRegion(region.Name));
                ((N2Region)region).RegionCapabilities = rc;
            }
        }
        #endregion
    }
}
