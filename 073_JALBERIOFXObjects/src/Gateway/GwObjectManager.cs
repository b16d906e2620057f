using System.Collections.Generic;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects.Gateway
{
    public class GwObjectManager
    {
        private const string K_DISPLAY_WRITABLE = "DisplayWritable";
        private const string K_SNVT_TYPE = "SNVTType";
        private const string K_PROTOCOL = "Protocol";
        private const string K_IO_MODE = "Mode";
        private const string K_BIT_SET = "BitSet";
        private const string K_VALUE = "Value";
        private const string K_PROTOCOL_REFERENCE = "ProtocolReference";
        private const string K_SNVT_COMPATIBLE_LIST = "SNVTCompatibleList";
        private const string K_LINK_REFERENCE = "LinkReference";

        private const int K_HEADER_SIZE = 7;
        private const int K_CONFIG_SIZE = 14;
        private const int K_DEV_SIZE = 5;
        private const int K_INPUT_SIZE = 8;
        private const int K_OUTPUT_SIZE = 5;
        private const int K_ATTRIBUTE_SIZE = 4;

        private const string K_DEV_ADDR = "DevAddr";
        private const string K_DEV_TYPE = "DevType";
        private const string K_DEV_SUBTYPE = "DevSubType";
        private const string K_DEV_KEY = "DevKey";
        private const string K_IS_CONNECTED = "IsConnected";

        IDeviceFactory m_oDeviceFactory;
        int m_nInputLimits;
        int m_nOutputLimits;
        int m_nAttributeLimits;

        #region Constructors
        public GwObjectManager()
        {
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }
        /// <summary>
        /// With the parameterless constructor every limit is 0. Each selected attribute after the
        /// first then opens a new object.
        /// </summary>
        public GwObjectManager(int nInputLimits, int nOutputLimits, int nAttributeLimits)
        {
            m_nInputLimits = nInputLimits;
            m_nOutputLimits = nOutputLimits;
            m_nAttributeLimits = nAttributeLimits;
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }
        #endregion

        #region Empty Objects Creation
        /// <summary>
        /// Every gateway object starts with the fixed Address and Disable inputs. GwObjectSimulator
        /// counts these two from the start.
        /// </summary>
        internal IGwObject CreateEmptyGatewayObject(IGatewayDevice oGwDevice, int nGwObjectID)
        {
            GatewayInput oInput;

            IGwObject oGwObj = new GatewayObject(oGwDevice, nGwObjectID);

            oInput = new GatewayInput("Address", "10175", null);
            oGwObj.AddItem(oInput);

            oInput = new GatewayInput("Disable", "10149", null);
            oGwObj.AddItem(oInput);

            return oGwObj;
        }
        #endregion

		#region Create Gateway Objects
        /// <summary>
        /// Walks the selected attributes of every point in order and fills the current gateway
        /// object. A new object is opened when a selected binding of the attribute would go past a
        /// limit.
        /// </summary>
        internal IList<IGwObject> CreateGatewayObjects(IGatewayDevice oGwDevice)
		{
            IList<IGwObject> oResult = new List<IGwObject>();
            ObjectItem oItem = null;
            GwObjectSimulator oSim = null;
            IGwObject oGwObj = null;
            bool bNewGwObject;
            
            foreach (IGatewayDevPoint oPoint in oGwDevice.Points)
			{
				foreach(IGatewayDevAttribute oAttr in oPoint.Attributes)
				{
					if (oAttr.Selected)
					{
                        bNewGwObject = false;

                        foreach (IGatewayDevAttribBinding oBind in oAttr.Bindings)
						{
							if (oBind.Selected)
							{
                                // The first selected binding always opens the first object.
                                if (oGwObj == null)
                                    bNewGwObject = true;
                                else
                                {
                                    // Each binding is checked against the counts before this
                                    // attribute is added. So any one binding that does not fit
                                    // moves the whole attribute to a new object, and its bindings
                                    // stay together.
                                    switch (oBind.BindingType)
                                    {
                                        case eBindingType.INP_BINDING:
                                            if (oSim.CanAddInput())
                                                break;
                                            else
                                                bNewGwObject = true;
                                            break;
                                        case eBindingType.OUT_BINDING:
                                            if (oSim.CanAddOutput())
                                                break;
                                            else
                                                bNewGwObject = true;
                                            break;
                                        case eBindingType.ATT_BINDING:
                                            if (!oSim.CanAddAttribute())
                                                bNewGwObject = true;
                                            break;
                                    }
                                }
							}
                        }

                        // Objects are numbered from 1 in the order they are created.
                        if (bNewGwObject) 
                        {
                            oSim = new GwObjectSimulator(m_nInputLimits, m_nOutputLimits, m_nAttributeLimits);
                            oGwObj = CreateEmptyGatewayObject(oGwDevice, oResult.Count + 1);
                            oResult.Add(oGwObj);
                        }

                        foreach (IGatewayDevAttribBinding oBind in oAttr.Bindings)
                        {
                            if (oBind.Selected)
							{
                                switch (oBind.BindingType)
                                {
                                    case eBindingType.INP_BINDING:
                                        // The Increment results are ignored, so an item is added
                                        // even when its count has reached the limit.
                                        oSim.IncrementInputs();
                                        oItem = new GatewayInput(oAttr.ShortName, 
                                                                    oAttr.SNVTCompatibleList,
                                                                    oBind);
                                        oGwObj.AddItem(oItem);
                                        break;

                                    case eBindingType.OUT_BINDING:
                                        oSim.IncrementOutputs();
                                        oItem = new GatewayOutput(oAttr.ShortName,
                                                                    TypeBuilder.GetInstance().Build(oAttr.SNVTType),
                                                                    oBind);
                                        ((Output)oItem).IsUIWritable = oAttr.IsDisplayWritable;
                                        oGwObj.AddItem(oItem);
                                        break;

                                    case eBindingType.ATT_BINDING:
                                        oSim.IncrementAttributes();
                                        oItem = new GatewayAttribute(oAttr.ShortName,
                                                                        TypeBuilder.GetInstance().Build(oAttr.SNVTType),
                                                                        oBind);
                                        ((GatewayAttribute)oItem).Value = oBind.Value;
                                        oGwObj.AddItem(oItem);
                                        break;
                                }

                                // Stores the 1-based number of the object that received the
                                // attribute, which is always the last one created.
                                oAttr.GatewayObjectID = oResult.Count;
							}
                        }
					}
				}
			}

			return oResult;
		}
		#endregion
	}
}
