/*
 * Groups the inputs, outputs and attributes of one gateway object and ties them to the gateway
 * device they came from, keeping the device key and a 1-based object number. AddItem sorts each
 * item into the profile list that matches its interface, rejects a second item of the same name in
 * that list regardless of case, and gives inputs and outputs a key derived from the object's own
 * key. The Remove methods and the private find helpers use the same case-insensitive name match.
 * IsEmpty reports whether anything beyond two inputs has been added.
 */
using System;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Objects.Gateway
{
    [Serializable]
    public class GatewayObject : NativeObject, IGwObject
    {
        private const string SWID = "O_gateway_id";
        private const string GWINFO_FILE = "GatewayInfo.xml";
        private const string GWCONFIG_NODE = "GatewayInfo/GatewayConfig";
        
        private int m_nGwObjectID;
        private string m_strGwDeviceKey;
        private IGatewayDevice m_oGwDevice;

        /// <summary>
        /// The name is "Gateway N2" for an N2Open device and "Gateway " followed by the subtype
        /// otherwise. This constructor leaves DevType and DevSubType null, while the other
        /// constructor leaves GatewayDevice null.
        /// </summary>
        public GatewayObject(IGatewayDevice oGwDevice, int nObjNumber)
            : base("Gateway " +
                    (oGwDevice.GatewayType == eGwDeviceType.N2Open
                        ? "N2"
                        : oGwDevice.GatewaySubType),
                string.Empty, null, SWID, "Extension Modules",
                new FwDimension(0, 0, 0, 8), (short)1302)
        {
            m_oGwDevice = oGwDevice;
            m_strGwDeviceKey = oGwDevice.Key;
            m_nGwObjectID = nObjNumber;
            // Each object gets its own profile, so AddItem and the Remove methods change only this
            // object's lists.
            moObjProfile = new ObjectProfile();
        }
        /// <summary>
        /// Object of a gateway device of 055's model (GWPlugInManager): DevType and DevSubType go to
        /// its XML.
        /// </summary>
        public GatewayObject(JALBERIO.FX.Devices.Gateway.GatewayDevice oGwDevice, int nObjNumber)
            : base("Gateway " +
                    (oGwDevice.DeviceTypeEnum == JALBERIO.FX.Devices.Gateway.DeviceTypes.N2Open
                        ? "N2"
                        : oGwDevice.DevSubType),
                string.Empty, null, SWID, "Extension Modules",
                new FwDimension(0, 0, 0, 8), (short)1302)
        {
            // The key and the object number are copied, but the device itself is not stored, so
            // GatewayDevice returns null for objects built here.
            m_strGwDeviceKey = oGwDevice.Key;
            m_nGwObjectID = nObjNumber;
            // DevType holds the enum name of the device type; GetGatewayObjectsXmlStream writes it
            // and DevSubType into each object's XML.
            m_strDevType = oGwDevice.DeviceTypeEnum.ToString();
            m_strDevSubType = oGwDevice.DevSubType;
            moObjProfile = new ObjectProfile();
        }
        private string m_strDevType;
        private string m_strDevSubType;
        public string DevType
        {
            get { return m_strDevType; }
        }
        public string DevSubType
        {
            get { return m_strDevSubType; }
        }
        /// <summary>
        /// ObjectIndex and the obsolete GwObjectID return the same number, and RelatedDeviceKey and
        /// GatewayDeviceKey return the same key.
        /// </summary>
        public int ObjectIndex
        {
            get { return m_nGwObjectID; }
        }
        public string RelatedDeviceKey
        {
            get { return m_strGwDeviceKey; }
        }
        public IGatewayDevice GatewayDevice
        {
            get { return m_oGwDevice; }
        }
        [Obsolete("Use IExternalObject.ObjectIndex property")]
        public int GwObjectID
        {
            get { return m_nGwObjectID; }
        }
        [Obsolete("Use IExternalObject.RelatedDeviceKey property")]
        public string GatewayDeviceKey
        {
            get { return m_strGwDeviceKey; }
        }

        #region Public Methods
        /// <summary>
        /// Adds Item to the array according to its type
        /// </summary>
        /// <param name="oAppItem"> the item that has to be inserted</param>
        public void AddItem(IApplicationItem oAppItem)
        {
            (oAppItem as ObjectItem).SetContainerObject(this);

            // The item must be an ObjectItem, because its container is set through that type
            // before it is sorted, so even an item that matches none of the three kinds below ends
            // up pointing at this object.
            IInput oInput = oAppItem as IInput;
            if (oInput != null)
            {
                // Names are compared ignoring case, so "Input" and "input" count as duplicates,
                // and Check.Assert reports the clash.
                Check.Assert(pFindInput(oAppItem.Name) == null, "GatewayObject.AddItem() - An item with the same name already exists");
                moObjProfile.Inputs.Add(oInput);
                // Input keys take the form object key, "\RIN\", item name; outputs use "\ROU\"
                // instead, and attributes get no key here.
                oInput.Key = this.Key + "\\RIN\\" + oAppItem.Name;
                return;
            }
            IOutput oOutput = oAppItem as IOutput;
            if (oOutput != null)
            {
                Check.Assert(pFindOutput(oAppItem.Name) == null, "GatewayObject.AddItem() - An item with the same name already exists");
                moObjProfile.Outputs.Add(oOutput);
                oOutput.Key = this.Key + "\\ROU\\" + oAppItem.Name;
                return;
            }
            // An item that is neither input, output nor attribute is added to no list, although
            // its container has already been set.
            IAttribute oAttr = oAppItem as IAttribute;
            if (oAttr != null)
            {
                Check.Assert(pFindAttribute(oAppItem.Name) == null, "GatewayObject.AddItem() - An item with the same name already exists");
                moObjProfile.Attributes.Add(oAttr);
                return;
            }
        }

        /// <summary>
        /// Returns the removed item, or null when no input has that name; the name match ignores
        /// case as in AddItem.
        /// </summary>
        public IApplicationItem RemoveInput(string strName)
        {
            IApplicationItem oItem = pFindInput(strName);
            if (oItem != null)
            {
                moObjProfile.Inputs.Remove(oItem as IInput);
            }
            return oItem;
        }

        public IApplicationItem RemoveAttribute(string strName)
        {
            IApplicationItem oItem = pFindAttribute(strName);
            if (oItem != null)
            {
                moObjProfile.Attributes.Remove(oItem as IAttribute);
            }
            return oItem;
        }

        public IApplicationItem RemoveOutput(string strName)
        {
            IApplicationItem oItem = pFindOutput(strName);
            if (oItem != null)
            {
                moObjProfile.Outputs.Remove(oItem as IOutput);
            }
            return oItem;
        }

        public void CalculateAllItemKeys()
        {
            this.ResetAllInnerKeys();
        }

        public bool IsEmpty
        {
            get
            {
                // Objects from GwObjectManager start with the two inputs Address and Disable, so
                // up to two inputs and nothing else still counts as empty, while a third input or
                // any output or attribute makes the object non-empty.
                if (this.Inputs.Count > 2)
                    return false;
                if (this.Outputs.Count > 0)
                    return false;
                if (this.Attributes.Count>0)
                    return false;
                return true;
            }
        }
        #endregion

        #region Non-Public Methods
        /// <summary>
        /// Linear scan that returns the first item whose name matches strName ignoring case, or
        /// null; pFindOutput and pFindAttribute do the same over their own lists.
        /// </summary>
        private IApplicationItem pFindInput(string strName)
        {
            foreach (IApplicationItem item in this.Inputs)
                if (string.Compare(item.Name, strName, true) == 0)
                    return item;
            return null;
        }
        private IApplicationItem pFindOutput(string strName)
        {
            foreach (IApplicationItem item in this.Outputs)
                if (string.Compare(item.Name, strName, true) == 0)
                    return item;
            return null;
        }
        private IApplicationItem pFindAttribute(string strName)        {
            foreach (IApplicationItem item in this.Attributes)
                if (string.Compare(item.Name, strName, true) == 0)
                    return item;
            return null; 
        }
                        #endregion
        public void UpdateFwDimension()
        {

        }

    }
}
