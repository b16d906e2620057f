/*
 * Turns an application object into XML. The interface method builds a new document with an XML
 * declaration and uses the public Serialize as its root element. Serialize first gets the base
 * container output, then places extra sections by position. A NetworkProfiles element goes right
 * after ApplicationProfile. The gateways element goes after the first anchor found. A
 * Services_Area element goes at the end. The protected overrides choose the header, profile and
 * contained-element serializers this class hands to its base, so each child element is treated as
 * a device application.
 */
using System;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Application;
using System.Xml;
using JALBERIO.Common.Application.Serializers;
using JALBERIO.Common.Network;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Macro;
using JALBERIO.FX.Common;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Applications.Data.Serializers
{
    /// <summary>
    /// Used both through IApplicationSerializer, which yields a whole XmlDocument, and directly,
    /// which yields one element in a caller-owned document.
    /// </summary>
    public class ApdApplicationSerializer : ApdContainerElementSerializer, IApplicationSerializer
    {
        protected const string XML_ELEM_APPELEMENT_DEFAULT = "Configuration";

        private const string XML_ELEM_DEVICEAPPLICATIONS = "DeviceApplications";
        /// <summary>
        /// These names are also the anchors Serialize searches among the application element's
        /// direct children to position inserted sections.
        /// </summary>
        private const string XML_ELEM_NETWORK_PROFILES = "NetworkProfiles";
        private const string XML_ELEM_APPPROFILE = "ApplicationProfile";

        public ApdApplicationSerializer(string defaultName, string defaultElementsNames) : base(defaultName, defaultElementsNames)
        {
        }

        /// <summary>
        /// The root element is named Configuration and its contained elements are grouped under
        /// DeviceApplications.
        /// </summary>
        public ApdApplicationSerializer() : this(XML_ELEM_APPELEMENT_DEFAULT, XML_ELEM_DEVICEAPPLICATIONS)
        {
        }

        #region IApplicationSerializer Members

        /// <summary>
        /// The explicit implementation only delegates, so callers that hold the concrete type use
        /// Serialize(XmlDocument, IApplication) instead.
        /// </summary>
        XmlDocument IApplicationSerializer.Serialize(IApplication oApplication)
        {
            return pSerialize(oApplication);
        }

        public XmlElement Serialize(XmlDocument destDoc, IApplication oApplication)
        {
            // The as cast yields null, not an exception, when the application is not an
            // IContainerElement; whatever the base does with that decides the outcome.
            XmlElement xmlAppElement = base.Serialize(destDoc, oApplication as IContainerElement);

            XmlElement xmlProtocol = this.InnerSerializeProtocolProfiles(destDoc, oApplication);
            if (xmlProtocol != null)
            {
                // SelectSingleNode with a bare name matches only a direct child element; if no
                // ApplicationProfile child exists, InsertAfter with a null reference puts
                // NetworkProfiles first.
                xmlAppElement.InsertAfter(xmlProtocol, xmlAppElement.SelectSingleNode(XML_ELEM_APPPROFILE));
            }

            // Create a gateways serializer.
            ApdGatewaysSerializer xmlGWSerializer = new ApdGatewaysSerializer();

            // Apply the GW profile serializer to make the XML element for the GW profile.
            XmlElement xmlGWProfileElement = xmlGWSerializer.Serialize(destDoc, oApplication);

            // Insert the XML element for the GW profile after the network profiles element.
            if (xmlGWProfileElement != null)
            {
                // Anchors are tried in the order NetworkProfiles, ApplicationProfile, Export,
                // Supervisor. For example, with no protocol profiles but an ApplicationProfile
                // child, the gateways element lands right after ApplicationProfile.
                XmlNode xmlGWProfileInsertBeforeNode = xmlAppElement.SelectSingleNode(XML_ELEM_NETWORK_PROFILES);
                if (xmlGWProfileInsertBeforeNode == null)
                    xmlGWProfileInsertBeforeNode = xmlAppElement.SelectSingleNode(XML_ELEM_APPPROFILE);
                if (xmlGWProfileInsertBeforeNode == null)
                    xmlGWProfileInsertBeforeNode = xmlAppElement.SelectSingleNode("Export");
                if (xmlGWProfileInsertBeforeNode == null)
                    xmlGWProfileInsertBeforeNode = xmlAppElement.SelectSingleNode("Supervisor");

                // If none of the four anchors exists, the reference node is null and the gateways
                // element becomes the first child.
                xmlAppElement.InsertAfter(xmlGWProfileElement, xmlGWProfileInsertBeforeNode);
            }
            
            // Serialize objects for Notification Services Area
            XmlElement xmlNotificationServices = InnerSerializeNotificationServices(destDoc, oApplication);
            if (xmlNotificationServices != null)
            {
                // Added after every other child, so Services_Area always ends the application
                // element.
                XmlUtility.AppendNode(destDoc, xmlAppElement, xmlNotificationServices);
            }

            return xmlAppElement;
        }

        //Serialize platform dependent data.
        protected virtual XmlElement InnerSerializeProtocolProfiles(XmlDocument destDoc, IApplication oApplication)
        {
            XmlNode xmlN2Profile = null;
            XmlNode xmlLonProfile = null;
            XmlNode xmlBacnetProfile = null;
            XmlElement xmlNetworkProfiles = null;

            bool bExported = false;

            ICompilingDictionary prtclDictionary = null;
            try
            {
                // The compiling dictionary is used only by the N2 profile serializer; the false
                // argument is passed through as given.
                prtclDictionary = FactoryRepository.GetFactory<ICompilerFactory>().CreateCompilingDictionary(oApplication, false);
            }
            catch (Exception ex)
            {
                // A failure raises a trace assertion but does not stop serialization, so the N2
                // profile is then serialized with a null dictionary.
                System.Diagnostics.Trace.Assert(false, "Some error occured creating the \"CompilingDictionary\":\n" + ex.Message);
                prtclDictionary = null;
            }

            // The application must have a network profile; the three protocol lookups below all
            // dereference it.
            INetworkProfile oNetworkProfile = oApplication.NetworkProfile;

            IN2FXProfile n2Profile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open) as IN2FXProfile;
            if (n2Profile != null)
            {
                // Needs at least one device application, since the first one's device is passed to
                // the N2 serializer.
                ApdN2ProfileSerializer n2ProfileSerializer = new ApdN2ProfileSerializer(oApplication.DeviceApplications[0].Device);
                xmlN2Profile = n2ProfileSerializer.Serialize(n2Profile, prtclDictionary);
                bExported = true;                
            }

            ILONProfile lonProfile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.LON) as ILONProfile;
            if (lonProfile != null)
            {
                ApdLONProfileSerializer lonProfileSerializer = new ApdLONProfileSerializer();

                xmlLonProfile = lonProfileSerializer.Serialize(lonProfile);
                bExported = true;
            }

            IBACnetProfile bacnetProfile = oNetworkProfile.GetProtocolProfile(eProtocolProfiles.BACnet) as IBACnetProfile;
            if (bacnetProfile != null)
            {
                ApdBACnetProfileSerializer bacNetProfileSerializer = new ApdBACnetProfileSerializer();
                xmlBacnetProfile = bacNetProfileSerializer.Serialize(bacnetProfile);
                bExported = true;
            }

            //Only serialize if data is available
            //Check if there is data to add to the XML
            if (bExported)
            {
                xmlNetworkProfiles = destDoc.CreateElement(XML_ELEM_NETWORK_PROFILES);

                if (xmlN2Profile != null)
                {
                    XmlUtility.AppendNode(destDoc, xmlNetworkProfiles, xmlN2Profile);
                }

                if (xmlLonProfile != null)
                {
                    XmlUtility.AppendNode(destDoc, xmlNetworkProfiles, xmlLonProfile);
                }

                if (xmlBacnetProfile != null)
                {
                    XmlUtility.AppendNode(destDoc, xmlNetworkProfiles, xmlBacnetProfile);
                }
            }

            // Null when no N2, LON or BACnet profile is present, which tells Serialize to insert
            // nothing.
            return xmlNetworkProfiles;
        }

        protected virtual XmlElement InnerSerializeNotificationServices(XmlDocument destDoc, IApplication app)
        {
            XmlElement xmlNotificationArea = null;
            XmlElement xmlAddressBook = null;

            // The address book is the only content of the services area, so without one the method
            // returns null.
            if (app.AddressBook != null)
            {
                ApdAddressBookSerializer addressBookSerializer = new ApdAddressBookSerializer();
                xmlAddressBook = addressBookSerializer.Serialize(destDoc, app);
            }
  
            // only add if content exists
            if (xmlAddressBook != null)
            {
                // Create Level I Tag
                xmlNotificationArea = destDoc.CreateElement("Services_Area");
            
                // Append children
                XmlUtility.AppendNode(destDoc, xmlNotificationArea, xmlAddressBook);
            }

            // Null when there is no address book or its serializer produced nothing.
            return xmlNotificationArea;
        }

        #endregion

        protected override XmlElement InnerSerializeHeader(XmlDocument destDoc, IApplicationElement oAppElement)
        {
            // m_sAppElementName is passed to the header serializer as it stands.
            ApdAppElementHeaderSerializer appHeadSerializer = new ApdApplicationHeaderSerializer(m_sAppElementName);
            return appHeadSerializer.Serialize(destDoc, oAppElement);
        }

        protected override XmlElement InnerSerializeContainedElement(XmlDocument destDoc, IApplicationElement appElement)
        {
            ApdDeviceApplicationSerializer deviceAppSerializer = new ApdDeviceApplicationSerializer();

            // The direct cast throws InvalidCastException for any contained element that is not an
            // IDeviceApplication.
            return deviceAppSerializer.Serialize(destDoc, (IDeviceApplication)appElement);
        }

        protected override XmlElement InnerSerializeProfile(XmlDocument destDoc, IApplicationElement oAppElement)
        {
            ApdNetworkProfileSerializer networkProfileSerializer = new ApdNetworkProfileSerializer(XML_ELEM_APPPROFILE);

            // Writes the application-level network profile under the ApplicationProfile name, the
            // anchor Serialize uses for later insertions.
            return networkProfileSerializer.Serialize(destDoc, (IContainerElement)oAppElement);
        }

        private XmlDocument pSerialize(IApplication oApplication)
        {
            XmlDocument destDoc = new XmlDocument();

            // The declaration is added before the root, so it stays the first node of the
            // document.
            XmlProcessingInstruction piHeader = destDoc.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'");
            destDoc.AppendChild(piHeader);

            XmlElement xmlApp = this.Serialize(destDoc, oApplication);

            destDoc.AppendChild(xmlApp);

            return destDoc;
        }
    }
}
