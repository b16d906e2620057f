/*
 * Serves CommPro applications as N2 or BACnet views over a loaded IApplication, and writes edited
 * values back into APD XML. N2 applications are loaded with CommProN2ApdManagerBase so the N2
 * profile is parsed; BACnet applications use the base manager. Each view copies the firmware
 * database format, export strings and device applications when it is constructed. Saving starts
 * from the caller's original APD bytes. It replaces the application profile element and, for the
 * Distributed format, writes each CP item's value into the master's or a slave's InReferences
 * node. The patched document is returned as UTF-8 bytes.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.N2;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Applications.Data.Serializers5;
using System.IO;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Applications.Data
{
    public class CommProApplicationManager : ICommProApplicationManager
    {

        /// <summary>
        /// Read-only N2 view. The format, N2Open protocol profile, database and device applications
        /// are captured once in the constructor.
        /// </summary>
        private class CommProApplicationN2 : ICommProApplicationN2
        {
            private IApplication m_Application;
            private eCDBApplicationFormat m_Format;
            private string m_Export; //All mac needed for building
            private string m_DisplayExport; //ascii representation of mac
            private IProtocolProfile m_Protocol;
            private IFwDatabase m_Database;
            private IDeviceApplications _deviceApplications;

            public CommProApplicationN2(IApplication app)
            {
                m_Application = app;
                m_Format = m_Application.FwDatabase.DBFormat;
                m_Protocol = m_Application.NetworkProfile.GetProtocolProfile(eProtocolProfiles.N2Open);
                m_Database = m_Application.FwDatabase;
                _deviceApplications = m_Application.DeviceApplications;

                // The export strings are read once here, so later changes to the database are not
                // reflected in ApplicationExport or DisplayExport.
                pInitExport();
            }

            public string ApplicationExport
            {
                get { return m_Export; }
            }

            public string DisplayExport
            {
                get { return m_DisplayExport; }
            }

            public eCDBApplicationFormat CDBFormat
            {
                get { return m_Format; }
            }

            public INetworkProfile NetworkProfile
            {
                get { return m_Application.NetworkProfile; }
            }

            public IN2FXProfile ProtocolProfile
            {
                // The stored protocol profile is cast with as, so this returns null if it is not
                // an IN2FXProfile.
                get { return m_Protocol as IN2FXProfile; }
            }

            public string ApplicationToken
            {
                // The token is built again on every read from the current network profile through
                // the registered application factory.
                get
                {
                    IApplicationFactory factory = FactoryRepository.GetFactory<IApplicationFactory>();
                    return ((IApplicationTokens)factory.CreateTokens(this.NetworkProfile)).ApplicationToken;
                }
            }

            public IDeviceApplications DeviceApplications
            {
                get { return _deviceApplications; }
            }
            private void pInitExport()
            {
                m_Export = m_Database.GetExport();
                m_DisplayExport = m_Database.GetDisplayExport();
            }
        }

        /// <summary>
        /// Read-only BACnet view. It captures the same data as the N2 view, without a protocol
        /// profile but with the file name.
        /// </summary>
        private class CommProApplicationBACnet : ICommProApplicationBACnet
        {
            private IApplication m_Application;
            private eCDBApplicationFormat m_Format;
            private string m_Export; //All mac needed for building
            private string m_DisplayExport; //string representation of mac
            private IFwDatabase m_Database;
            private string _fileName;
            private IDeviceApplications _deviceApplications;

            public CommProApplicationBACnet(IApplication app)
            {
                m_Application = app;
                m_Format = m_Application.FwDatabase.DBFormat;
                m_Database = m_Application.FwDatabase;
                // Only the file-path load sets FileName, so a view built from a byte array holds
                // whatever the created application had by default.
                _fileName = m_Application.FileName;
                _deviceApplications = m_Application.DeviceApplications;

                pInitExport();
            }

            public string ApplicationExport
            {
                get { return m_Export; }
            }

            public string DisplayExport
            {
                get { return m_DisplayExport; }
            }

            public eCDBApplicationFormat CDBFormat
            {
                get { return m_Format; }
            }

            public INetworkProfile NetworkProfile
            {
                get { return m_Application.NetworkProfile; }
            }

            public string ApplicationToken
            {
                get
                {
                    IApplicationFactory factory = FactoryRepository.GetFactory<IApplicationFactory>();
                    return ((IApplicationTokens)factory.CreateTokens(this.NetworkProfile)).ApplicationToken;
                }
            }

            public IDeviceApplications DeviceApplications
            {
                get { return _deviceApplications; }
            }

            /// <summary>
            /// Converts the hex export string to bytes on each call instead of caching the result.
            /// </summary>
            public byte[] ExportStream()
            {
                return Utilities.Converters.BaseConverter.HexToByte(m_Export);
            }

            public string FileName
            {
                get { return _fileName; }
            }

            private void pInitExport()
            {
                m_Export = m_Database.GetExport();
                m_DisplayExport = m_Database.GetDisplayExport();
            }
        }
        #region ICommProApplicationManager Members

        public ICommProApplicationN2 BuildCommProApplicationN2(string fileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {

            // Uses the N2 manager so the builder set includes N2ProfileBuilder and the N2 profile
            // section is parsed.
            CommProApdManagerBase apdManager = new CommProN2ApdManagerBase();
            IApplication app = apdManager.LoadApplication(fileName, oParseContext, oParseEventHandler);

            return new CommProApplicationN2(app);
        }

        /// <summary>
        /// The cast matches because _loadApplication builds a CommProApplicationN2 for every
        /// protocol value other than BACnet.
        /// </summary>
        public ICommProApplicationN2 BuildCommProApplicationN2(byte[] apdFileStream)
        {
            ICommProApplication app = _loadApplication(apdFileStream, eProtocolProfiles.N2Open);
            return (ICommProApplicationN2)app;
        }

        public ICommProApplicationBACnet BuildCommProApplicationBACnet(string fileName, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // Uses the base manager, so no N2 profile section is parsed for BACnet.
            CommProApdManagerBase apdManager = new CommProApdManagerBase();
            IApplication app = apdManager.LoadApplication(fileName, oParseContext, oParseEventHandler);

            return new CommProApplicationBACnet(app);
        }

        public ICommProApplicationBACnet BuildCommProApplicationBACnet(byte[] apdFileStream)
        {
            ICommProApplication app = _loadApplication(apdFileStream, eProtocolProfiles.BACnet);
            return (ICommProApplicationBACnet)app;
        }

        /// <summary>
        /// apdFileStream must hold the original APD bytes; it is patched and returned as new bytes.
        /// </summary>
        public byte[] SaveCommProApplicationN2(ICommProApplicationN2 app, byte[] apdFileStream)
        {
            byte[] xml = _SaveApplication(app, apdFileStream);
            return xml;
        }

        /// <summary>
        /// Shares the same save path as N2, since only ICommProApplication members are used.
        /// </summary>
        public byte[] SaveCommProApplicationBACnet(ICommProApplicationBACnet app, byte[] apdFileStream)
        {
            byte[] xml = _SaveApplication(app, apdFileStream);
            return xml;
        }

        /// <summary>
        /// Internal method a CompProApplicationN2 or a CommProApplicationBACnet based
        /// upon the eProtocol passed in.
        /// </summary>
        /// <param name="apdFileStream"></param>
        /// <param name="eProtocol"></param>
        /// <returns></returns>
        private ICommProApplication _loadApplication(byte[] apdFileStream, eProtocolProfiles eProtocol)
        {
            // The byte-array path parses with ParseContext(false) and no event handler, so no
            // progress events are raised.
            Stream stream = null;
            CommProApdManagerBase apdManager = null;
            ICommProApplication app = null;

            stream = new MemoryStream(apdFileStream);
            // BACnet selects the base manager; any other protocol value takes the N2 branch.
            if (eProtocol == eProtocolProfiles.BACnet)
            {
                apdManager = new CommProApdManagerBase();
                app = new CommProApplicationBACnet(apdManager.LoadApplication(stream,
                                                                              new ParseContext(false),
                                                                              null));
            }
            else
            {
                apdManager = new CommProN2ApdManagerBase();
                app = new CommProApplicationN2(apdManager.LoadApplication(stream,
                                                                         new ParseContext(false),
                                                                         null));
            }
            return app;
        }

        //Attempts to save the information for an application back to an .apd file and
        //return a byte[].
        private byte[] _SaveApplication(ICommProApplication app, byte[] apdFileStream)
        {
            int index = 0;
            Stream stream = new MemoryStream(apdFileStream);

            XmlDocument oApd = new XmlDocument();
            // With a null XmlResolver, external resources referenced by the document are not
            // resolved while loading.
            oApd.XmlResolver = null;
            oApd.Load(stream);

            ApdApplicationProfileSerializer oSerializer = new ApdApplicationProfileSerializer();
            XmlElement element = oSerializer.SerializePart(app.NetworkProfile);

            // ImportNode with deep set to true is needed because the serializer's element belongs
            // to another document; ReplaceChild expects Configuration/ApplicationProfile to be a
            // direct child of the root.
            XmlNode newAppProfile = oApd.ImportNode(element, true);
            XmlNode oldAppProfile = oApd.SelectSingleNode("Configuration/ApplicationProfile");
            oApd.DocumentElement.ReplaceChild(newAppProfile, oldAppProfile);

            XmlElement root = oApd.DocumentElement;
            // Device item values are written only for the Distributed database format; other
            // formats get just the profile replacement.
            if (app.CDBFormat == eCDBApplicationFormat.Distributed)
            {
                index = 0;
                foreach (IDeviceApplication deviceApp in app.DeviceApplications)
                {
                    XmlElement XmlDevice = null;
                    XmlElement XmlDeviceNode = null;

                    // The master writes into the root's O_Macro object. Each non-master device
                    // takes the next child of SlaveConfigurations in order, so with devices
                    // [master, A, B], A uses ChildNodes[0] and B uses ChildNodes[1].
                    if (deviceApp.Device.DeviceType == JALBERIO.Common.Devices.eDeviceType.MASTER)
                    {
                        XmlDevice = (XmlElement)root.SelectSingleNode("AppObjects/O_Macro/I_AppObject");
                        XmlDeviceNode = (XmlElement)XmlDevice.SelectSingleNode("InReferences");
                    }
                    else
                    {
                        XmlDevice = (XmlElement)root.SelectSingleNode("SlaveConfigurations");
                        if (XmlDevice != null)
                        {
                            XmlDevice = (XmlElement)XmlDevice.ChildNodes[index];
                            XmlDevice = (XmlElement)XmlDevice.SelectSingleNode("AppObjects/O_Macro/I_AppObject");

                            XmlDeviceNode = (XmlElement)XmlDevice.SelectSingleNode("InReferences");

                            index++;
                        }
                    }

                    if (deviceApp.Profile != null && deviceApp.Profile.PermanentItems != null)
                    {
                        foreach (IDeviceItem deviceItem in deviceApp.Profile.PermanentItems)
                        {
                            // Only CP-category items are written. Each item is located by its name
                            // under InReferences, and its text goes into the first child of its
                            // Value node.
                            if (deviceItem.ItemCategory == eItemCategory.CPItem)
                            {
                                XmlNode node = XmlDeviceNode.SelectSingleNode(deviceItem.Name);
                                XmlNode valueNode = node.SelectSingleNode("Value");

                                // A struct item is written field by field through its Fields node.
                                // An enum item stores its state's numeric value, and any other
                                // item stores Value.ToString().
                                if (deviceItem.Type is IStructType)
                                {
                                    XmlNode fieldsNode = node.SelectSingleNode("Fields");
                                    _saveFieldValuesForDeviceCPs(fieldsNode, ((IStructItem)deviceItem).Fields);
                                }
                                else if (deviceItem.Type is IEnumType)
                                {
                                    valueNode.FirstChild.Value = ((IEnumValue)(deviceItem.Value)).ToState().Value.ToString();
                                }
                                else
                                {
                                    valueNode.FirstChild.Value = (deviceItem.Value).ToString();
                                }
                            }
                        }

                    }

                }
            }
            // The result is the document's OuterXml encoded as UTF-8 bytes.
            return System.Text.Encoding.UTF8.GetBytes(oApd.OuterXml);
        }

        /// <summary>
        /// Recursively writes struct field values. Each field is found by name under parentNode,
        /// and nested structs descend into their own Fields node.
        /// </summary>
        private void _saveFieldValuesForDeviceCPs(XmlNode parentNode, IFieldItems fields)
        {
            XmlNode fieldNode = null;
            XmlNode fieldValueNode = null;
            XmlNodeList nodeList = null;
            XmlNode xmlFields = null;

            foreach (IFieldItem field in fields)
            {
                BaseItem item = (BaseItem)field;
                fieldNode = parentNode.SelectSingleNode(item.Name);
                if (item.Type is IStructType)
                {
                    IStructItem structItem = (IStructItem)item;
                    nodeList = fieldNode.SelectNodes("Fields");
                    // When a field has several Fields nodes, the last one with more than one child
                    // node is used; otherwise the first and only one is used.
                    if (nodeList.Count > 1)
                    {
                        foreach (XmlNode node in nodeList)
                        {
                            if (node.ChildNodes != null
                                &&
                                node.ChildNodes.Count > 1)
                            {
                                xmlFields = node;
                            }
                        }
                    }
                    else
                    {
                        xmlFields = nodeList.Item(0);
                    }
                    _saveFieldValuesForDeviceCPs(xmlFields, structItem.Fields);
                }
                else
                {
                    fieldValueNode = fieldNode.SelectSingleNode("Value");
                    if (item.Type is IEnumType)
                    {
                        // Enum fields store the numeric value of their state, matching how
                        // top-level enum items are written.
                        fieldValueNode.FirstChild.Value = ((IEnumValue)(item.Value)).ToState().Value.ToString();
                    }
                    else
                    {
                        fieldValueNode.FirstChild.Value = (item.Value).ToString();
                    }
                }
            }
        }
        #endregion

    }

}
