/*
 * Builds a FixedMap LON profile for one named device from an XML template file. The template is
 * parsed twice into separate profiles. One keeps the template's items, and the other keeps only
 * its functional blocks and header data, because its NV and CP lists are cleared after device
 * capabilities are attached. The result is then assembled in order: system NVs, always-created
 * system CPs, template NVs (linking heartbeat ones to the device's receive-heartbeat CP), then
 * template CPs, each indexed one past the current maximum. The ProgramID is the template's prefix
 * followed by the device's suffix.
 */
using System;
using System.Xml;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Types;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Profiles.LON
{
    public class LONProfileBuilderFromTemplate : LONProfileBuilder
    {
        protected const string XML_LONDEVICEITEMS = "DeviceItems";
        /// <summary>
        /// Path relative to the LONProfile element. The prefix is taken from the first attribute of
        /// the element it selects.
        /// </summary>
        private const string K_PROGRAMID_PREFIX = "ProgramID/Prefix";	

        public LONProfileBuilderFromTemplate(TypeBuilderEx typeBuilder, MeasureSystem measureSystem, string deviceName) :
            base(typeBuilder, measureSystem, deviceName)
        {
        }

        /// <summary>
        /// Requires the device name given to the constructor. An empty file name throws
        /// ArgumentNull, and XmlDocument.Load throws on a missing file or malformed XML.
        /// </summary>
        public ILONProfile Build(string fileName)
        {
            string prefix = null;
            if (fileName == "") throw new LONProfileException(LONProfileException.eLONProfileExceptionType.ArgumentNull);
            XmlElement element;
            XmlDocument xmlDocument = new XmlDocument();
            // With no resolver, external DTDs and entities are not fetched while the template
            // loads.
            xmlDocument.XmlResolver = null;
            LONProfile profileTemp = new LONProfile();
            LONProfile profile = new LONProfile();
            profileTemp.Type = eLONProfileType.FixedMap;
            profile.Type = eLONProfileType.FixedMap;

            xmlDocument.Load(fileName);

            element = (XmlElement)xmlDocument.SelectSingleNode(XML_LONPROFILE);
            if (element != null)
            {
                element = (XmlElement)element.SelectSingleNode(K_PROGRAMID_PREFIX);
                // The prefix is read from the first attribute by position, not by name.
                prefix = element.Attributes[0].Value.ToString();
            }

            // Two parses give two independent sets of item objects. Only profileTemp's items reach
            // the result, while profile keeps its parsed functional blocks, self-documentation and
            // CP user file.
            pInnerBuild(profileTemp, (XmlElement)xmlDocument.SelectSingleNode(XML_LONPROFILE));
            pInnerBuild(profile, (XmlElement)xmlDocument.SelectSingleNode(XML_LONPROFILE));

            profile.DeviceCapabilities = LONDeviceCaps.CreateInstance(profile, _deviceName, _typeBuilder, MeasureSystem);
            profile.CPItems.Clear();
            profile.NVItems.Clear();
            LONNetworkTuningCP tuningCP = null;
            bool HBSet = false;
            LONDeviceCaps lonDeviceCaps = (LONDeviceCaps)profile.DeviceCapabilities;
            // If no LONProfile element was found, prefix is null, and the concatenation yields
            // just the suffix.
            prefix += lonDeviceCaps.ProgramIDSuffix;
            profile.ProgramID = new LONProgramID(prefix);

            foreach (LONNetworkNV item in lonDeviceCaps.SystemNVs)
            {
                item.LONIndex = Utility.GetLonIndexMaxValueNVs(profile) + 1;
                profile.NVItems.Add(item);
            }
            // Every system CP that Utility.IsReceiveHeartBeat accepts is remembered, whether or
            // not it is AlwaysCreate, and the last one in the list wins.
            foreach (LONNetworkTuningCP item in lonDeviceCaps.SystemCPs)
            {
                if (item.AlwaysCreate)
                {
                    item.LONIndex = Utility.GetLonIndexMaxValueCPs(profile) + 1;
                    profile.CPItems.Add(item);
                }
                if (Utility.IsReceiveHeartBeat(item))
                {
                    tuningCP = item;
                }
            }

            // Template NVs are numbered after the system NVs. For example, if system NVs end at
            // index 5, the first template NV gets 6.
            foreach (LONNetworkNV item in profileTemp.NVItems)
            {
                item.LONIndex = Utility.GetLonIndexMaxValueNVs(profile) + 1;
                profile.NVItems.Add(item);
                if (item.HasHeartBeat && tuningCP != null)
                {
                    if (!HBSet)
                    {
                        // The heartbeat CP is added once, on the first NV that needs it; if the
                        // device exposes no receive-heartbeat CP, nothing is linked.
                        tuningCP.LONIndex = Utility.GetLonIndexMaxValueCPs(profile) + 1;
                        profile.CPItems.Add(tuningCP);
                        HBSet = true;
                    }
                    tuningCP.LinkedItem.Add(item);
                }
            }

            // Template CPs come last, after the system CPs and any heartbeat CP, and are
            // renumbered in the same way.
            foreach (LONNetworkCP item in profileTemp.CPItems)
            {
                item.LONIndex = Utility.GetLonIndexMaxValueCPs(profile) + 1;
                profile.CPItems.Add(item);
            }

            return profile;
        }

        /// <summary>
        /// Reads only NodeSelfDocString and UserCPFile from the header, then the functional blocks
        /// and items. An XmlException while reading the header is reported as NameAttributeEmpty.
        /// </summary>
        private void pInnerBuild(LONProfile profile, XmlElement element)
        {
            XmlNodeList nodeList;
            XmlElement elementHeader = (XmlElement)element.SelectSingleNode(XML_LONHEADER);
            XmlAttributeCollection atts;

            if (elementHeader != null)
            {
                atts = elementHeader.Attributes;

                try
                {
                    profile.DeviceSelfDoc = atts["NodeSelfDocString"].Value;
                    profile.CPUserFile = atts["UserCPFile"].Value;
                }
                catch (XmlException)
                {
                    throw new LONProfileException(LONProfileException.eLONProfileExceptionType.NameAttributeEmpty);
                }
            }

            XmlNode nodeFB = element.SelectSingleNode(XML_LONFUNCIONALBLOCKS);
            if (nodeFB != null)
            {
                nodeList = nodeFB.SelectNodes(XML_LONFUNCIONALBLOCK);
                InnerBuildFunctionalBlock(profile, nodeList);
            }

            XmlNode node = element.SelectSingleNode(XML_LONITEMS);
            if (node != null)
            {
                nodeList = node.SelectNodes(XML_LONITEM);
                pInnerBuildItems(profile, nodeList);
            }


        }

        /// <summary>
        /// Finds the first DeviceItem descendant whose Name equals the device name and returns its
        /// ProgramID attribute. It throws DeviceNotSupported when there is no match.
        /// </summary>
        private string pInnerBuildDevices(XmlElement element)
        {
            XmlElement element1 = null;
            foreach (XmlElement deviceItem in element.SelectNodes("descendant::DeviceItem"))
            {
                if (deviceItem.GetAttribute("Name") == _deviceName)
                {
                    element1 = deviceItem;
                    break;
                }
            }
            if (element1 == null) throw new LONProfileException(LONProfileException.eLONProfileExceptionType.DeviceNotSupported);
            return element1.Attributes["ProgramID"].Value;
        }

        /// <summary>
        /// Unlike the base class loader, items are never bound to network items. Each one is only
        /// marked on the network and split into NVs or CPs.
        /// </summary>
        private void pInnerBuildItems(LONProfile profile, XmlNodeList nodeList)
        {
            XmlElement element = null;
            LONNetworkItem networkItem;
            LONNetworkFactory networkFactory = new LONNetworkFactory(MeasureSystem);

            if (nodeList != null)
            {
                for (int i = 0; i < nodeList.Count; i++)
                {
                    element = (XmlElement)nodeList.Item(i);
                    networkItem = (LONNetworkItem)networkFactory.BuildLONNetworkItem(profile, element, _typeBuilder);
                    networkItem.OnTheNetwork = true;
                    if (networkItem is LONNetworkNV) profile.NVItems.Add((LONNetworkNV)networkItem);
                    else profile.CPItems.Add((LONNetworkCP)networkItem);
                }
            }
        }
    }
}
