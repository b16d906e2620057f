/*
 * Defines the shared base for parsers that build devices, templates, services, resources, trend,
 * event and notification settings from hardware and firmware XML documents. Subclasses supply
 * those parse methods and the two display hooks. The base class classifies device names against
 * fixed name lists, filled once by the static constructor and matched by case-insensitive prefix.
 * AddDisplaysToDevice drives the display hooks for local and then remote displays.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Events;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;
using JALBERIO.Common.Services;
using JALBERIO.Utilities;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Devices.Parsers
{
    public abstract class DeviceParser
    {        
        #region Constructor

        public DeviceParser(FX.Devices.Factories.DeviceBuilder builder)
        {
            this.m_DeviceBuilder = builder;
        }

        #endregion

        #region Interface

        /// <summary>
        /// For each mode the subclass first locates the displays node under the firmware-version
        /// node, then adds its entries to the device's matching list: LocaleDisplays for Local,
        /// RemoteDisplays for Remote.
        /// </summary>
        public void AddDisplaysToDevice(System.Xml.XmlNode oFwVersionNode, Device oDev)
        {
            pAddDisplayToDevice(pGetDisplaysNode(oFwVersionNode, eFXDisplayMode.Local), oDev.LocaleDisplays, eFXDisplayMode.Local);
            pAddDisplayToDevice(pGetDisplaysNode(oFwVersionNode, eFXDisplayMode.Remote), oDev.RemoteDisplays, eFXDisplayMode.Remote);
        }
        #endregion

        #region Properties
        #endregion

        #region Methods

        public abstract Device Parse(string sDeviceName, string sFWVersion, XmlDocument hWDoc, XmlDocument fWDoc);

        public abstract DeviceTemplate ParseTemplate(string DeviceName, XmlDocument hWDoc, XmlDocument fWDoc);

        public abstract IServices ParseServices(ITypeBuilder typeBuilder, string DeviceName, string sFWVersion, XmlDocument doc);

        public abstract HWResources ParseHWResources(ITypeBuilder typeBuilder, string DeviceName, string sFWVersion, XmlDocument doc);

        public abstract ITrendsConfig ParseTrendsConfig(string strDeviceName, string strFWVersion, XmlDocument oXmlDocument);

        public abstract IEventsConfig ParseEventsConfig(string strDeviceName, string strFWVersion, XmlDocument oXmlDocument);

        public abstract JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INotificationTag> ParseNotificationTags(string sDeviceName, string sFWVersion, XmlDocument oFwDoc);

        /// <summary>
        /// Lists are tried in the order high, intermediate, low, and the first match decides, so a
        /// name matching two lists gets the earlier type. An unmatched name trips the assertion
        /// and, if execution continues, yields Undefined. A null name throws at ToUpper.
        /// </summary>
        protected eDeviceType pRetriveDeviceType(string sName)
        {
            sName = sName.ToUpper();
            if (pIsContained(ms_oHighDeviceNameList, sName))
                return eDeviceType.H;
            else if (pIsContained(ms_oIntermediateDeviceNameList, sName))
                return eDeviceType.I;
            else if (pIsContained(ms_oLowDeviceNameList, sName))
                return eDeviceType.L;
            else
                Check.Assert(false, "Unknown device type");

            return eDeviceType.Undefined;
        }

        /// <summary>
        /// Because matching is by common prefix, "FX07" also counts as an IOM device: its four
        /// characters equal the first four of "FX07IOM".
        /// </summary>
        protected bool pIsIOMDevice(string sDeviceName)
        {
            return pIsContained(ms_oIOMDeviceNameList, sDeviceName);
        }
        protected bool pIsVirtualDevice(string sDeviceName)
        {
            return pIsContained(ms_oVirtualDeviceNameList, sDeviceName);
        }
        #endregion

        #region Fields        
        static IList<string> ms_oHighDeviceNameList;
        static IList<string> ms_oIntermediateDeviceNameList;
        static IList<string> ms_oLowDeviceNameList;
        static IList<string> ms_oIOMDeviceNameList;
        static IList<string> ms_oVirtualDeviceNameList;
        protected FX.Devices.Factories.DeviceBuilder m_DeviceBuilder;
        #endregion

        #region Private & Protected Methods

        /// <summary>
        /// FXGEN is in both the high and the virtual lists, so it classifies as type H and also as
        /// virtual.
        /// </summary>
        static DeviceParser()
        {
            ms_oHighDeviceNameList = new List<string>(2);
            ms_oIntermediateDeviceNameList = new List<string>(5);
            ms_oLowDeviceNameList = new List<string>(3);
            ms_oIOMDeviceNameList = new List<string>(2);
            ms_oVirtualDeviceNameList = new List<string>(1);
            
            ms_oHighDeviceNameList.Add("FX16");
            ms_oHighDeviceNameList.Add("MD20");
            ms_oHighDeviceNameList.Add("FXGEN");

            ms_oIntermediateDeviceNameList.Add("FX06");
            ms_oIntermediateDeviceNameList.Add("FX06YORK");
            ms_oIntermediateDeviceNameList.Add("FX07");
            ms_oIntermediateDeviceNameList.Add("FX14");
            ms_oIntermediateDeviceNameList.Add("FXVMA");

            ms_oLowDeviceNameList.Add("FX05");
            ms_oLowDeviceNameList.Add("FX10");
            ms_oLowDeviceNameList.Add("FX15");
            
            ms_oIOMDeviceNameList.Add("FX07IOM");
            ms_oIOMDeviceNameList.Add("FX14IOM");

            ms_oVirtualDeviceNameList.Add("FXGEN");
            
        }        
     

        /// <summary>
        /// Compares only the first min(length) characters, ignoring case. "FX14IOM" against "FX14"
        /// compares "FX14" with "FX14" and matches, so IOM names are found in the intermediate
        /// list. An empty name matches the first entry of any non-empty list.
        /// </summary>
        bool pIsContained(IEnumerable<string> oList, string strItemToFind)
        {
            foreach (String sItem in oList)
            {
                Int32 nMinLength = Math.Min(sItem.Length, strItemToFind.Length);
                if (sItem.Substring(0,nMinLength).Equals(strItemToFind.Substring(0, nMinLength),
                StringComparison.InvariantCultureIgnoreCase))
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the node holding the displays for the given mode; AddDisplaysToDevice passes the
        /// result straight to pAddDisplayToDevice.
        /// </summary>
        protected abstract XmlNode pGetDisplaysNode(XmlNode oFwVersionNode, eFXDisplayMode eFXDisplayMode);

        protected abstract void pAddDisplayToDevice(XmlNode oListNode, IList<IDisplayTemplate> oDispList, eFXDisplayMode mode);
       


        #endregion
    }
}
