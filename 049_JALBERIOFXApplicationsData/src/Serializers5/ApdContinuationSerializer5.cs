/*
 * Builds the complete XML document for an application. The explicit
 * IApplicationSerializer.Serialize first recalculates the container statistics. InnerSerialize
 * then gives every collectable element its position indexes, creates a document with an XML
 * declaration and builds a Configuration root from the header. Sections follow in a fixed order:
 * IOM devices, application profile, network profiles, graphics, app objects, connections,
 * displays, events, trends, services, web and slaves. A separate part serializer builds each
 * section, and a null section is skipped. App objects, displays, events, trends and web use only
 * the first device application. AppElementComparer orders elements by ExecOrderWeight.
 */
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Serializers;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections;
using JALBERIO.Common.Network;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
    #region ApdContainerSerializer

    public abstract class ApdContainerSerializer
    {
        protected ApdContinuationSerializer m_ContinuationSerializer;

        public ApdContainerSerializer()
        {
            m_ContinuationSerializer = new ApdContinuationSerializer();
        }

        public virtual XmlElement SerializeGraphicElements(XmlDocument destDoc, IContainerElement oContainer)
        {
            // The base returns null, so AddChildNode skips the graphics section.
            // ApdApplicationSerializer5 does not override this, so its output has no graphics
            // element.
            return null;
        }

        public virtual XmlElement Serialize(XmlDocument destDoc, IContainerElement oContainer)
        {
            // AppObjects is created even when the macro serializer returns null, which leaves the
            // element empty.
            XmlElement oRootEl = destDoc.CreateElement("AppObjects");
            ApdMacroSerializer oMasterMacro = new ApdMacroSerializer();
            XmlElement oMasterMacroEl = oMasterMacro.Serialize(destDoc, oContainer);
            if (oMasterMacroEl != null) oRootEl.AppendChild(oMasterMacroEl);

            return oRootEl;
        }

        public abstract XmlElement SerializeHeader(XmlDocument destDoc, IContainerElement oContainer);

        public abstract XmlElement SerializeProfile(XmlDocument destDoc, IContainerElement oContainer);
    }

    #endregion

    #region ApdApplicationSerializer5

    public class ApdApplicationSerializer5 : ApdContainerSerializer, IApplicationSerializer
    {
        XmlDocument IApplicationSerializer.Serialize(IApplication oApplication)
        {
            // The application must also be an IContainerElement; otherwise stats cannot be read
            // and this line throws.
            IContainerElementStatistics stats = (oApplication as IContainerElement).Statistics;
            stats.Calculate();

            return InnerSerialize(oApplication);
        }

        private XmlDocument InnerSerialize(IApplication oApplication)
        {
            // Indexes are assigned before any section is built, so every section is built after
            // the indexes are set.
            pCalculatePositionIndexes(oApplication);
            XmlDocument destDoc = new XmlDocument();
            // This only writes the declaration text; the actual encoding depends on how the caller
            // saves the document.
            XmlProcessingInstruction xmlVersion = destDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'");
            destDoc.AppendChild(xmlVersion);

            // The header builder creates the root element. Every later section is attached beneath
            // it, and the root is added to the document only at the end.
            XmlElement oRootEl = SerializeHeader(destDoc, oApplication as IContainerElement);

            XmlElement oIOMDevicesEl = SerializeIOMDevices(destDoc, oApplication);
            AddChildNode(oRootEl, oIOMDevicesEl);

            XmlElement oAppProfileEl = SerializeProfile(destDoc, oApplication as IContainerElement);
            AddChildNode(oRootEl, oAppProfileEl);

            XmlElement oNetProfilesEl = SerializeNetworkProfiles(destDoc, oApplication);
            AddChildNode(oRootEl, oNetProfilesEl);

            XmlElement oGraphicsEl = SerializeGraphicElements(destDoc, oApplication as IContainerElement);
            AddChildNode(oRootEl, oGraphicsEl);

            // This requires DeviceApplications to hold at least one entry. Only index 0 is used
            // here and for displays, events, trends and web.
            XmlElement oAppObjectsEl = Serialize(destDoc, oApplication.DeviceApplications[0] as IContainerElement);
            AddChildNode(oRootEl, oAppObjectsEl);

            XmlElement oConnectionsEl = SerializeConnections(destDoc, oApplication);
            AddChildNode(oRootEl, oConnectionsEl);

            XmlElement oDisplaysEl = SerializeDisplays(destDoc, oApplication.DeviceApplications[0]);
            AddChildNode(oRootEl, oDisplaysEl);

            XmlElement oEventsEl = SerializeEvents(destDoc, oApplication.DeviceApplications[0]);
            AddChildNode(oRootEl, oEventsEl);

            XmlElement oTrendsEl = SerializeTrends(destDoc, oApplication.DeviceApplications[0]);
            AddChildNode(oRootEl, oTrendsEl);

            XmlElement oServicesEl = SerializeServices(destDoc, oApplication);
            AddChildNode(oRootEl, oServicesEl);

            XmlElement oWebEl = SerializeWeb(destDoc, oApplication.DeviceApplications[0]);
            AddChildNode(oRootEl, oWebEl);

            XmlElement oSlaveEl = SerializeSlaves(destDoc, oApplication);
            AddChildNode(oRootEl, oSlaveEl);

            // The root is appended after the declaration, so the declaration stays the first node.
            destDoc.AppendChild(oRootEl);

            return destDoc;
        }

        /// <summary>
        /// Calculate all the various indexes based on position inside the container
        /// </summary>
        /// <param name="oApplication"></param>
        private void pCalculatePositionIndexes(IApplication oApplication)
        {
            // Each top-level collection restarts its positions at 0 and receives container index
            // 0.
            pCalculatePositionIndexes(0, oApplication.NetworkProfile.VolatilesItems);
            pCalculatePositionIndexes(0, oApplication.NetworkProfile.PermanentItems);
            pCalculatePositionIndexes(0, oApplication.DeviceApplications);
        }

        /// <summary>
        /// Recursive calculation of all indexes based on container element
        /// collections
        /// </summary>
        /// <param name="iParentIndex"></param>
        /// <param name="oElements"></param>
        private void pCalculatePositionIndexes(int iParentIndex, System.Collections.IEnumerable oElements)
        {
            int iChildIndex = 0;
            IApplicationElement oAppEl;
            IContainerElement oContainer;
            // Each element gets the next position in its collection. Its inputs, outputs and child
            // elements then restart at 0, and their ContainerIndex is set to this element's local
            // position, not a global index. For example, the third element (position 2) gives its
            // inputs positions 0 and 1 with ContainerIndex 2. Every element must be an
            // ICollectableElement and every collection must be non-null, or the loop throws.
            foreach (ICollectableElement oElement in oElements)
            {
                oElement.PositionIndex = iChildIndex++;
                oElement.ContainerIndex = iParentIndex;
                oAppEl = oElement as IApplicationElement;
                if (oAppEl != null)
                {
                    pCalculatePositionIndexes(oElement.PositionIndex, oAppEl.Inputs);
                    pCalculatePositionIndexes(oElement.PositionIndex, oAppEl.Outputs);
                    oContainer = oAppEl as IContainerElement;
                    if (oContainer != null) pCalculatePositionIndexes(oElement.PositionIndex, oContainer.AppElements);
                }
            }
        }

        private void AddChildNode(XmlElement oRootEl, XmlElement oExportSection)
        {
            // Sections whose serializer returns null are silently left out.
            if (oExportSection != null) oRootEl.AppendChild(oExportSection);
        }

        private XmlElement SerializeIOMDevices(XmlDocument destDoc, IApplication oApplication)
        {
            ApdIOMDevicesSerializer serIOMDevs = new ApdIOMDevicesSerializer();
            return serIOMDevs.SerializePart(destDoc, oApplication);
        }

        private XmlElement SerializeSlaves(XmlDocument destDoc, IApplication oApplication)
        {
            ApdApplicationPartSerializer serslave = new ApdSlavesSerializer();
            return serslave.SerializePart(destDoc, oApplication);
        }

        private XmlElement SerializeWeb(XmlDocument destDoc, IDeviceApplication iDeviceApplication)
        {
            ApdDeviceApplicationPartSerializer serWeb = new ApdWebSerializer();
            return serWeb.SerializePart(destDoc, iDeviceApplication);
        }

        private XmlElement SerializeServices(XmlDocument destDoc, IApplication oApplication)
        {
            ApdApplicationPartSerializer serServicez = new ApdServicesSerializer();
            return serServicez.SerializePart(destDoc, oApplication);
        }

        private XmlElement SerializeTrends(XmlDocument destDoc, IDeviceApplication iDeviceApplication)
        {
            ApdDeviceApplicationPartSerializer serTrend = new ApdTrendsSerializer();
            return serTrend.SerializePart(destDoc, iDeviceApplication);
        }

        private XmlElement SerializeEvents(XmlDocument destDoc, IDeviceApplication iDeviceApplication)
        {
            ApdDeviceApplicationPartSerializer serEvent = new ApdEventsSerializer();
            return serEvent.SerializePart(destDoc, iDeviceApplication);
        }

        private XmlElement SerializeDisplays(XmlDocument destDoc, IDeviceApplication iDeviceApplication)
        {
            ApdDeviceApplicationPartSerializer serDisplay = new ApdDisplaysSerializer();
            return serDisplay.SerializePart(destDoc, iDeviceApplication);
        }

        private XmlElement SerializeConnections(XmlDocument destDoc, IApplication oApplication)
        {
            ApdConnectionSerializer serConnection = new ApdConnectionSerializer();
            // Connections are built from the application's container view rather than from a
            // device application.
            return serConnection.SerializePart(destDoc, oApplication as IContainerElement);
        }

        private XmlElement SerializeNetworkProfiles(XmlDocument destDoc, IApplication oApplication)
        {
            ApdApplicationPartSerializer serNetprofile = new ApdNetworkProfileSerializer();
            return serNetprofile.SerializePart(destDoc, oApplication);
        }

        public override XmlElement SerializeProfile(XmlDocument destDoc, IContainerElement oContainer)
        {
            ApdApplicationPartSerializer serAppProfile = new ApdApplicationProfileSerializer();
            // The container is passed back as an IApplication, because the profile serializer only
            // accepts applications.
            return serAppProfile.SerializePart(destDoc, oContainer as IApplication);
        }

        public override XmlElement SerializeHeader(XmlDocument destDoc, IContainerElement oContainer)
        {
            XmlElement oRootEl;
            // The container must be an IApplication; otherwise oHeader cannot be read and this
            // line throws.
            IApplicationHeader oHeader = (oContainer as IApplication).Header;
            oRootEl = destDoc.CreateElement("Configuration");
            XmlUtility.AddNode(destDoc, oRootEl, "Name", oHeader.Name);
            // Some element names differ from header properties: Group holds Category and User
            // holds Author.
            XmlUtility.AddNode(destDoc, oRootEl, "Group", oHeader.Category);
            XmlUtility.AddNode(destDoc, oRootEl, "Model", oHeader.Model);
            XmlUtility.AddNode(destDoc, oRootEl, "Description", oHeader.Description);
            XmlUtility.AddNode(destDoc, oRootEl, "User", oHeader.Author);
            XmlUtility.AddNode(destDoc, oRootEl, "Code", oHeader.Code);
            // ToolVersion is converted with ToString, so a null value throws here, unlike the string
            // fields.
            XmlUtility.AddNode(destDoc, oRootEl, "Tool", oHeader.ToolVersion.ToString());
            XmlUtility.AddNode(destDoc, oRootEl, "Device", oHeader.Device);
            XmlUtility.AddNode(destDoc, oRootEl, "FWVersion", oHeader.FwVersion);
            XmlUtility.AddNode(destDoc, oRootEl, "UnitSystem", oHeader.UnitSystem.ToString());

            // Supervisor is a nested element whose only child is SysLib.
            XmlElement supervisorNode = XmlUtility.AddNode(destDoc, oRootEl, "Supervisor");
            XmlUtility.AddNode(destDoc, supervisorNode, "SysLib", oHeader.SysLib);
            return oRootEl;

        }

        #region AppElementComparer

        /// <summary>
        /// Compares two elements by ExecOrderWeight in ascending order, so weights 5 and 2 give 3
        /// and the lighter element comes first. If either element is not an IAppObject, the pair
        /// counts as equal.
        /// </summary>
        public class AppElementComparer : IComparer<IApplicationElement>
        {
            public int Compare(IApplicationElement x, IApplicationElement y)
            {
                int iResult = 0;
                // Try casting to IAppObject to compare ExecOrderWeight and if there is something to compare use it!
                IAppObject xAppObject = x as IAppObject;
                IAppObject yAppObject = y as IAppObject;
                if (xAppObject != null && yAppObject != null)
                {
                    iResult = xAppObject.ExecOrderWeight - yAppObject.ExecOrderWeight;
                }
                return iResult;
            }
        }
        #endregion

    }   

    #endregion
}
