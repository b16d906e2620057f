/*
 * Wraps a network viewer form as a COM object. A host first creates the form through Init or the
 * string constructor, loads a device tree with RefreshGrid, and parents, sizes and displays it
 * with Show. RefreshGrid turns the XML into a NetworkViewItem tree, then makes sibling addresses
 * consistent from the leaves upward and reports each adjusted item through DeviceAddressChanged.
 * Form events are relayed to the host's four events, and a ref cancel flag carries the host's
 * answer back. Most methods dereference the form field, so they need a created form.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;

using JALBERIO.FX.UI.NetworkViewer;

namespace JALBERIO.FX.Interop.NetworkViewer
{
    /// <summary>
    /// AutoDual gives COM clients a class interface for the public members, and ComSourceInterfaces
    /// publishes the four events through NetworkViewerInteropEvents, matched by name.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual), ComSourceInterfaces(typeof(NetworkViewerInteropEvents))]
    public class NetworkViewerInterop
    {
        /// <summary>
        /// bCancel is passed by reference, so a value a handler sets flows back to whoever raised
        /// the event.
        /// </summary>
        public delegate void NetworkChangedDelegate(string strXml, ref bool bCancel);

        public event NetworkChangedDelegate DeviceAdded = null;
        public event NetworkChangedDelegate DeviceChanged = null;
        public event NetworkChangedDelegate DeviceAddressChanged = null;
        public event NetworkChangedDelegate DeviceRemoved = null;

        /// <summary>
        /// Kept separately from the form so a value set before Init still reaches the form Init
        /// creates.
        /// </summary>
        private string m_strMeasureSystem = "SI";

        /// <summary>
        /// Stays null after the parameterless constructor until Init runs.
        /// </summary>
        private NetworkViewFrm m_oNetworkViewFrm = null;

        public NetworkViewerInterop()
        {

        }

        public NetworkViewerInterop(string strFXBuilderRootDir)
        {
            m_oNetworkViewFrm = new NetworkViewFrm(strFXBuilderRootDir);
        }

        [ComVisible(true)]
        public void Init(string strFXBuilderRootDir)
        {
            // A new form replaces any earlier one, and it gets no event relays until Show is
            // called on it.
            m_oNetworkViewFrm = new NetworkViewFrm(strFXBuilderRootDir);
            m_oNetworkViewFrm.SetMeasureSystem(m_strMeasureSystem);
        }

        [ComVisible(true)]
        public void RefreshGrid(string strXml)
        {
            // DeviceAddressChanged may fire during parsing, before the grid receives the tree.
            m_oNetworkViewFrm.RefreshGrid(pXmlDeserialize(strXml));
        }

        [ComVisible(true)]
        public void EnableDevice(string sDevKey, bool bEnable)
        {
            m_oNetworkViewFrm.EnableRow(sDevKey, bEnable);
        }

        [ComVisible(true)]
        public void SetMeasureSystem(string strMeasureSystem)
        {
            m_strMeasureSystem = strMeasureSystem;

            // Stored even when no form exists yet; Init applies the stored value to the form it
            // creates.
            if (m_oNetworkViewFrm != null)
            {
                m_oNetworkViewFrm.SetMeasureSystem(m_strMeasureSystem);
            }
        }

        [ComVisible(true)]
        public void Show(IntPtr hWndParent, int nXpos, int nYpos, int nWidth, int nHeight)
        {
            m_oNetworkViewFrm.SetParentWnd(hWndParent);
            m_oNetworkViewFrm.SetBounds(nXpos, nYpos, nWidth, nHeight);
            // Handlers are detached before being attached, so calling Show twice still makes each
            // form event reach the host once.
            m_oNetworkViewFrm.OnDeviceAdded -= new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceAdded);
            m_oNetworkViewFrm.OnDeviceChanged -= new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceChanged);
            m_oNetworkViewFrm.OnDeviceAddressChanged -= new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceAddressChanged);
            m_oNetworkViewFrm.OnDeviceRemoved -= new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceRemoved);
            m_oNetworkViewFrm.OnDeviceAdded += new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceAdded);
            m_oNetworkViewFrm.OnDeviceChanged += new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceChanged);
            m_oNetworkViewFrm.OnDeviceAddressChanged += new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceAddressChanged);
            m_oNetworkViewFrm.OnDeviceRemoved += new NetworkViewFrm.NetworkChangeDelegate(m_oNetworkViewFrm_OnDeviceRemoved);

            m_oNetworkViewFrm.Show();
        }

        [ComVisible(true)]
        public void ExpandAllNodes(int nLevel)
        {
            m_oNetworkViewFrm.ExpandAllNodes(nLevel);
        }

        [ComVisible(true)]
        public void RemoveAllRows()
        {
            m_oNetworkViewFrm.RemoveAllRows();
        }

        [ComVisible(true)]
        public string GetXmlFromFile(string strFile)
        {
            string strResult = "";

            // A missing file yields an empty string instead of an exception.
            if (System.IO.File.Exists(strFile))
            {
                strResult = System.IO.File.ReadAllText(strFile);
            }

            return strResult;
        }

        [ComVisible(true)]
        public void SetBounds(int nXpos, int nYpos, int nWidth, int nHeight)
        {
            m_oNetworkViewFrm.SetBounds(nXpos, nYpos, nWidth, nHeight);
        }

        private NetworkViewItem pXmlDeserialize(string strXml)
        {
            XmlDocument xmlDoc = new XmlDocument();
            // A null resolver stops the document from fetching external DTDs or entities while
            // loading.
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(strXml);
            // Expects the tree root as the first child of the document element.
            NetworkViewItem oNetworkViewItem = pCreateNetworkItem(xmlDoc.DocumentElement.FirstChild, null);
            pMakeAddressConsistent(oNetworkViewItem);
            return oNetworkViewItem;
        }

        /// <summary>
        /// Works in post-order. For a root with child A, which has A1 and A2, and child B, the list
        /// A1, A2 is fixed first, then the list A, B.
        /// </summary>
        private void pMakeAddressConsistent(NetworkViewItem oNetworkViewItem)
        {
            if (oNetworkViewItem.HasChildren)
            {
                foreach (NetworkViewItem oChildItem in oNetworkViewItem.Children)
                {
                    pMakeAddressConsistent(oChildItem);
                }

                AddressManager oAddressManager = new AddressManager();
                // A null result is treated as no address changes.
                List<NetworkViewItem> lstChangedItems = oAddressManager.MakeAddressesConsistent(oNetworkViewItem.Children);

                if (lstChangedItems != null)
                {
                    foreach (NetworkViewItem item in lstChangedItems)
                    {
                        if (DeviceAddressChanged != null)
                        {
                            // Each item gets a fresh flag, and a handler's cancel has no effect
                            // here.
                            bool bCancel = false;
                            DeviceAddressChanged(item.Serialize(), ref bCancel);
                        }
                    }
                }
            }
        }

        private NetworkViewItem pCreateNetworkItem(XmlNode oXmlNode, NetworkViewItem oParent)
        {
            // CreateInstance receives the whole node, but only child elements named NetItem become
            // child items.
            NetworkViewItem oNetworkItem = NetworkViewItem.CreateInstance(oXmlNode, oParent);

            foreach (System.Xml.XmlNode oXmlChildNode in oXmlNode.ChildNodes)
            {
                if (oXmlChildNode.Name == "NetItem")
                {
                    NetworkViewItem oChildItem = pCreateNetworkItem(oXmlChildNode, oNetworkItem);
                    // Each child is linked to its parent when created and then added to the
                    // parent's list, so the tree is complete before address checks run.
                    oNetworkItem.Add(oChildItem);
                }
            }

            return oNetworkItem;
        }

        /// <summary>
        /// If the host has no handler, bCancel reaches the form unchanged. Otherwise the host's
        /// value is returned to it.
        /// </summary>
        private void m_oNetworkViewFrm_OnDeviceAdded(string strXml, ref bool bCancel)
        {
            if (DeviceAdded != null)
            {
                DeviceAdded(strXml, ref bCancel);
            }
        }

        private void m_oNetworkViewFrm_OnDeviceChanged(string strXml, ref bool bCancel)
        {
            if (DeviceChanged != null)
            {
                DeviceChanged(strXml, ref bCancel);
            }
        }

        private void m_oNetworkViewFrm_OnDeviceAddressChanged(string strXml, ref bool bCancel)
        {
            if (DeviceAddressChanged != null)
            {
                DeviceAddressChanged(strXml, ref bCancel);
            }
        }

        /// <summary>
        /// Removal passes the device key rather than an XML string.
        /// </summary>
        private void m_oNetworkViewFrm_OnDeviceRemoved(string sKey, ref bool bCancel)
        {
            if (DeviceRemoved != null)
            {
                DeviceRemoved(sKey, ref bCancel);
            }
        }
    }
}
