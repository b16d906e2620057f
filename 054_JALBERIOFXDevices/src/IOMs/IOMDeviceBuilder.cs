/*
 * Parses the IOM devices configuration XML, whose path comes from the database connection
 * settings, into IOM models cached by category name. These models are served as a list of
 * supported IOMs or looked up by name. The constructor loads the whole file: for each category's
 * firmware versions, it reads the supported setups, the channels and the supported objects.
 * ParseSetup builds a map from type plus direction to external device types, and ParseChannels
 * uses that map to attach the allowed device types to each channel. The cache is static and is
 * replaced whenever an instance is constructed, so FreeInstance followed by GetInstance reloads
 * the file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.XPath;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Utilities.Xml;
using JALBERIO.FX.Devices.ExternalDevices;

namespace JALBERIO.FX.Devices.IOMs
{
    internal class IOMDeviceBuilder : IIOMRepository
    {
        #region Fields

        /// <summary>
        /// Static and keyed by category name. The constructor assigns a new dictionary to it, so
        /// reconstructing the builder discards earlier entries.
        /// </summary>
        private static Dictionary<String, IIOMModel> m_TemplateCache;
 
        #endregion

        #region Static Methods

        private static IOMDeviceBuilder _theInstance;

        /// <summary>
        /// Creates the builder on the first call, which loads the whole file, and returns the same
        /// object afterwards. CreateInstance behaves the same way.
        /// </summary>
        public static IOMDeviceBuilder GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new IOMDeviceBuilder();
            }
            return _theInstance;
        }

        public static IOMDeviceBuilder CreateInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new IOMDeviceBuilder();
            }
            return _theInstance;
        }

        public static void FreeInstance()
        {
            // Clears only the instance reference. The static cache keeps its models until the next
            // construction replaces it.
            _theInstance = null;
        }

        #endregion

        #region Constructor

        private IOMDeviceBuilder()
        {
            string sIOMFile = JALBERIO.Common.DBConnections.GetInstance().IOMDevicesConfigurationFile;
            m_TemplateCache = new Dictionary<string, IIOMModel>();
            pLoadDevices(sIOMFile);            
        }

        #endregion

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IIOMModel> SupportedIOMs
        {
            // Wraps the cache values in a new read-only list on each call, in the dictionary's
            // enumeration order.
            get { return new ReadOnlyList<IIOMModel>(m_TemplateCache.Values); }
        }

        internal IIOMModel GetTemplate(string IOM)
        {            
            IIOMModel oValue = null;
            // TryGetValue leaves oValue null when the name is absent, while a null name throws
            // ArgumentNullException.
            m_TemplateCache.TryGetValue(IOM, out oValue);
            return oValue;
        }

        private void pLoadDevices(string sIOMFile) 
        {
            XPathDocument doc = new XPathDocument(sIOMFile);
            XPathNavigator oXPathDeviceNav = doc.CreateNavigator();

            XPathNodeIterator oIterCategories = oXPathDeviceNav.Select("Categories/Category");
            while (oIterCategories.MoveNext())
            {
                XPathNavigator oCategoryNav = oIterCategories.Current;
                string sCategoryName = oCategoryNav.GetAttribute("Name", ""); 

                XPathNodeIterator oIterModels = oCategoryNav.Select("Models/Model");
                while (oIterModels.MoveNext())
                {
                    XPathNavigator oModelNav = oIterModels.Current;
                    oModelNav.GetAttribute("Name", "");
                }

                XPathNodeIterator oIterFwVersions = oCategoryNav.Select("FwVersions/FwVersion");
                while (oIterFwVersions.MoveNext())
                {
                    //FW
                    XPathNavigator oFwNav = oIterFwVersions.Current;
                    string sFwId = oFwNav.GetAttribute("Id", "");
                    string sNetworkInterfaceFileName = oFwNav.GetAttribute("NetworkInterfaceFileName", "");
                    string sApplicationId = oFwNav.GetAttribute("ApplicationID", "");

                    // The SupportedSetup element is required, because ParseSetup calls
                    // SelectChildren on whatever is passed to it.
                    Dictionary<string, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType>> hashSetups = ParseSetup(oFwNav.SelectSingleNode("SupportedSetup"));
                    XPathNavigator oChannels = oFwNav.SelectSingleNode("Channels");
                    // Channels must exist and carry an integer PhysicalChannels attribute, or this
                    // line throws.
                    int physicalChannelNum = int.Parse(oChannels.GetAttribute("PhysicalChannels", ""));
                    JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels = ParseChannels(oChannels, hashSetups);

                    XPathNodeIterator oIterObjects = oFwNav.Select("SupportedObjects/Object");
                    List<IIOMObjectTemplate> listObjects = new List<IIOMObjectTemplate>();
                    while (oIterObjects.MoveNext())
                    {
                        XPathNavigator oObjectNav = oIterObjects.Current;
                        string swId = oObjectNav.GetAttribute("Key", "");
                        // Each object needs an integer Id. Its Key attribute becomes the
                        // template's SwId.
                        int value = int.Parse(oObjectNav.GetAttribute("Id", ""));
                        XPathNavigator oReplaceableObjs = oObjectNav.SelectSingleNode("ReplaceableObjects");
                        string sReplaceableObjs = null;
                        if (oReplaceableObjs != null)
                        {
                            // ReplaceableObjects is optional. Its raw inner XML is passed through
                            // as one comma-separated string, and null is passed when it is absent.
                            sReplaceableObjs = oReplaceableObjs.InnerXml;
                        }
                        listObjects.Add(new IOMObjcetTemplate(value, swId, sReplaceableObjs));

                    }

                    // The key is the category name. A second FwVersion in the same category, or a
                    // repeated category name, therefore makes Dictionary.Add throw
                    // ArgumentException.
                    m_TemplateCache.Add(sCategoryName, new IOMDeviceModel(sCategoryName,
                                             sFwId,
                                             sApplicationId,
                                             channels,
                                             listObjects)
                                        );
                }

            }
        }

        private Dictionary<string, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType>> ParseSetup(XPathNavigator oSetupNav)
        {
            Dictionary<string/*DO, DI.. etc*/, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType>> setupDictionary = new Dictionary<string, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType>>();
            List<IChannel> listRet = new List<IChannel>();

            // Each child element of SupportedSetup becomes one dictionary entry.
            XPathNodeIterator oIterSetup = oSetupNav.SelectChildren(XPathNodeType.Element);
            IExternalDeviceRepository externalDevRepo = ExternalDeviceRepository.GetInstance();
            while (oIterSetup.MoveNext())
            {
                XPathNavigator oNav = oIterSetup.Current;
                string sEleName = oNav.GetAttribute("Type", "");
                string sDirection = oNav.GetAttribute("Direction", "");
                string sSignalTypeIds = oNav.GetAttribute("ExternalDeviceTypesIDs", "");
                List<IExternalDeviceType> signalTypes = new List<IExternalDeviceType>();

                // Every comma-separated piece must parse as an integer. For example, "3,7" gives
                // two repository lookups, while an empty attribute yields one empty piece and
                // int.Parse throws.
                string[] signalTypeIdsArr = sSignalTypeIds.Split(',');
                foreach (string id in signalTypeIdsArr)
                {
                    signalTypes.Add(externalDevRepo.GetExternalDeviceType(int.Parse(id)));
                }

                // The key joins Type and Direction, so Type "X" with Direction "In" gives "XIn". A
                // repeated pair throws ArgumentException.
                setupDictionary.Add(sEleName + sDirection, new ReadOnlyList<IExternalDeviceType>(signalTypes));
            }
            return setupDictionary;
        }

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> ParseChannels(XPathNavigator oChannelsNav, Dictionary<string/*DO, DI.. etc*/, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IExternalDeviceType>> oSetupDictionary)
        {
            List<IChannel> listRet = new List<IChannel>();

            XPathNodeIterator oIterChannels = oChannelsNav.SelectChildren(XPathNodeType.Element);
            while (oIterChannels.MoveNext())
            {               
                XPathNavigator oNav = oIterChannels.Current;

                // ID and ChannelNum have no fallback and must be integers. PinNumber is passed
                // through XmlUtility.GetDefaultValue with "0" before parsing.
                int id = int.Parse(oNav.GetAttribute("ID", ""));
                int channelNumber = int.Parse(oNav.GetAttribute("ChannelNum", ""));
                int nPinNumber = int.Parse(XmlUtility.GetDefaultValue(oNav.GetAttribute("PinNumber", ""), "0"));
                string directionStr = oNav.GetAttribute("Direction", "");
                string description = oNav.GetAttribute("Description", "");
                string typeStr = oNav.GetAttribute("Type", "");
                string circuitTypeStr = oNav.GetAttribute("CircuitType", "");

                eChannelDirection direction = Channel.GetChannelDirection(directionStr);
                eChannelType type = Channel.GetChannelType(typeStr);
                eCircuitType circuitType = Channel.GetCircuitType(circuitTypeStr);

                // Looks up the setup by the same Type-plus-Direction join that ParseSetup uses, so
                // every channel needs a matching setup entry or a KeyNotFoundException follows.
                // Channels that share a pair share the same device type list.
                listRet.Add(new Channel(id, description, direction, channelNumber, type, circuitType, nPinNumber, oSetupDictionary[typeStr + directionStr]));
        
            }

            return new ReadOnlyList<IChannel>(listRet);
        }
    }
}
