/*
 * Builds and holds typed hardware-object wrappers for the first device application of an
 * ExpressContext. The constructor walks the application tree recursively and creates an AI, AO, DI
 * or DO wrapper for each hardware object. It gives every wrapper a channel number checked against
 * the device's supported channels of that kind, recording numbers so later objects avoid them. It
 * then snapshots all wrappers into one list and rewrites each device-localized object's channel
 * and analog setup attributes as enum types built from the platform generic device's channels. DO
 * wrappers keep a reference back to this container to find the other members of their group.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Application;

using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FXBuilder.Express.Server.HwObjects
{
    public class HwObjectsContainer
    {

        #region ---------------- Member Variables ----------------------

        /// <summary>
        /// Typed wrappers in scan order; a relay group contributes one DO per mapped channel, in
        /// mapped-channel order.
        /// </summary>
        private List<AI> m_AIs;
        private List<AO> m_AOs;
        private List<DI> m_DIs;
        private List<DO> m_DOs;

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<BaseHwObj> m_AllObjects;

        /// <summary>
        /// Supported channels of the device application's device, split by type and direction; used
        /// only to validate channel numbers during the scan.
        /// </summary>
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> m_SupportedAIChannels;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> m_SupportedAOChannels;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> m_SupportedDIChannels;
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> m_SupportedDOChannels;

        /// <summary>
        /// Channel numbers already handed out for each kind during the scan; pGetValidChannelNumber
        /// appends to these so later objects of the same kind are steered to a channel not yet
        /// taken.
        /// </summary>
        private List<short> m_UsedAIChannels;
        private List<short> m_UsedAOChannels;
        private List<short> m_UsedDIChannels;
        private List<short> m_UsedDOChannels;

        ChannelsDeployer m_ChannelDeployer = null;
        ExpressContext m_Context = null;

        #endregion ---------------------------------------------------------

        #region ---------------- Contructor ----------------------------

        public HwObjectsContainer(ExpressContext oContext)
        {

            m_Context = oContext;
            m_ChannelDeployer = new ChannelsDeployer(oContext);

            // Only the first device application is scanned, so the template must contain at least
            // one.
            IDeviceApplication oDeviceApp = oContext.ApplicationTemplate.DeviceApplications[0];
            this.m_AIs = new List<AI>();
            this.m_AOs = new List<AO>();
            this.m_DIs = new List<DI>();
            this.m_DOs = new List<DO>();

            this.m_UsedAIChannels = new List<short>();
            this.m_UsedAOChannels = new List<short>();
            this.m_UsedDIChannels = new List<short>();
            this.m_UsedDOChannels = new List<short>();

            IDevice oDevice = oDeviceApp.Device;
            this.m_SupportedAIChannels = oDevice.SupportedChannels.FindAll(ch => ch.ChannelType == eChannelType.Analog && ch.ChannelDirection == eChannelDirection.Input);
            this.m_SupportedAOChannels = oDevice.SupportedChannels.FindAll(ch => ch.ChannelType == eChannelType.Analog && ch.ChannelDirection == eChannelDirection.Output);
            this.m_SupportedDIChannels = oDevice.SupportedChannels.FindAll(ch => ch.ChannelType == eChannelType.Digital && ch.ChannelDirection == eChannelDirection.Input);
            this.m_SupportedDOChannels = oDevice.SupportedChannels.FindAll(ch => ch.ChannelType == eChannelType.Digital && ch.ChannelDirection == eChannelDirection.Output);

            // Scanning must finish before the combined list is built and before the attribute
            // resets, because both read the typed lists.
            this.pScann(oDeviceApp as IContainerElement, oDeviceApp.Device.Name);

            // Add all collections elements to hteh channels collection
            ArrayList oAllObj = new ArrayList();
            // The combined list is built once, in the order AIs, DIs, AOs, DOs; RemoveObject
            // changes only the typed lists, so AllHwObjects and GetChannelsToken keep the objects
            // found at construction.
            oAllObj.AddRange(this.m_AIs);
            oAllObj.AddRange(this.m_DIs);
            oAllObj.AddRange(this.m_AOs);
            oAllObj.AddRange(this.m_DOs);
            this.m_AllObjects = new ReadOnlyList<BaseHwObj>(oAllObj);

            // The resets take their channels from the platform generic device, not from the device
            // application's device used to validate numbers during the scan.
            this.ResetAllChannels(m_Context.PlatformGenericDevice.FxDevice.SupportedChannels);  
            this.ResetAllSetups(m_Context.PlatformGenericDevice.FxDevice.SupportedChannels);
        }      
        #endregion ---------------------------------------------------------

        #region ---------------- Public Methods/Properties ---------------------

        public void RemoveObject(IHwObject oHwObj)
        {
            // The kind is decided by the first mapped channel alone; all wrappers of that kind for
            // which Equals holds are removed, and a channel type outside the four cases removes
            // nothing.
            IChannelSetup connection = oHwObj.MappedChannels[0];
            switch (connection.ChannelType)
            {
                case eChannelSetupType.AnalogInput:
                    this.m_AIs.RemoveAll(oAI => oAI.Equals(oHwObj));
                    break;
                case eChannelSetupType.DigitalInput:
                    this.m_DIs.RemoveAll(oDI => oDI.Equals(oHwObj));
                    break;
                case eChannelSetupType.AnalogOutput:
                    this.m_AOs.RemoveAll(oAO => oAO.Equals(oHwObj));
                    break;
                case eChannelSetupType.DigitalOutput:
                    this.m_DOs.RemoveAll(oDO => oDO.Equals(oHwObj));
                    break;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<BaseHwObj> AllHwObjects
        {
            get
            {
                return this.m_AllObjects;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<AI> AIs
        {
            get
            {
                return new ReadOnlyList<AI>(m_AIs);
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<AO> AOs
        {
            get
            {
                return new ReadOnlyList<AO>(m_AOs);
            }
        }
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DI> DIs
        {
            get
            {
                return new ReadOnlyList<DI>(m_DIs);
            }
        }
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DO> DOs
        {
            get
            {
                return new ReadOnlyList<DO>(m_DOs);
            }
        }

        #endregion ---------------------------------------------------------

        #region ---------------- Private Methods  ----------------------------

        /// <summary>
        /// Each pass filters the given channels by its own type and direction before rebuilding the
        /// attributes of that list.
        /// </summary>
        private void ResetAllChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels)
        {
            
            this.ResetChannel(this.m_AIs, oChannels, eChannelType.Analog, eChannelDirection.Input);
            this.ResetChannel(this.m_AOs, oChannels, eChannelType.Analog, eChannelDirection.Output);
            this.ResetChannel(this.m_DIs, oChannels, eChannelType.Digital, eChannelDirection.Input);
            this.ResetChannel(this.m_DOs, oChannels, eChannelType.Digital, eChannelDirection.Output);

            
        }

        private void ResetAllSetups(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels)
        {            
            this.ResetAnalogSetup(this.m_AIs, oChannels, eChannelDirection.Input);
            this.ResetAnalogSetup(this.m_AOs, oChannels, eChannelDirection.Output);
        }

        /// <summary>
        /// For each device-localized object, the channel attribute at its mapped index gets a fresh
        /// enum type whose states are the matching channels' descriptions and numbers, in the given
        /// order. The old state number is kept when Converter.OutOfRange accepts it for the new
        /// type; otherwise the type's default is used. For example, with channels 1 to 4 and a
        /// stored value of 6 that falls outside that range, the attribute becomes the default.
        /// </summary>
        private void ResetChannel(System.Collections.IEnumerable oHwObjList, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels, eChannelType chType, eChannelDirection chDir)
        {

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oOrderChannels = oChannels.FindAll(ch => ch.ChannelDirection == chDir && ch.ChannelType == chType);
            TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();

            IAttribute oChannelAttr; 
            List<INameValueCouple<int, string>> oListStates;


            foreach (BaseHwObj oObj in oHwObjList)
            {
                // Objects localized elsewhere keep their attributes unchanged.
                if (oObj.Localization != eObjectLocalization.Device)
                    continue;

                oChannelAttr = (oObj).WrappedObject.ChannelAttribute[((BaseHwObj)oObj).MappedChannelIndex];

               
                // An object with no channel attribute at its mapped index is skipped.
                if (oChannelAttr == null)
                    continue;
                oListStates = new List<INameValueCouple<int, string>>();
                foreach (IChannel oCh in oOrderChannels)
                {
                    oListStates.Add(new NameValueCouple<int, string>(oCh.Description, oCh.ChannelNumber));                    
                }
                IEnumType oNewEnumType = oTypeBuilder.BuildEnumType(oListStates);
                // The old value is read before the type is replaced so its state number can be
                // checked against the new type.
                IEnumValue oOriginalValue = (oChannelAttr as IItem).Value as IEnumValue;
                (oChannelAttr as IItem).Type = oNewEnumType;

                if (Converter.OutOfRange((IType)oNewEnumType, oOriginalValue.ToState().Value))
                {
                    (oChannelAttr as IItem).Value = ((IType)oNewEnumType).GetDefault();
                }
                else
                    (oChannelAttr as IItem).Value = oNewEnumType.CreateValue(oOriginalValue.ToState().Value);
            }
        }

        /// <summary>
        /// For each device-localized analog object, the setup attribute becomes an enum of the
        /// external device types supported by the object's current channel, with FwId as the state
        /// value. The previous value survives only if the new type has a state with the same value;
        /// otherwise the type default is used.
        /// </summary>
        private void ResetAnalogSetup(System.Collections.IEnumerable oHwObjList, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oChannels, eChannelDirection chDir)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oOrderChannels = oChannels.FindAll(ch => ch.ChannelDirection == chDir && ch.ChannelType == eChannelType.Analog);
            TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();

            IAttribute oSetupAttr;
            IChannel oChannelSelected;
            List<INameValueCouple<int, string>> oListStates;

            foreach (BaseHwObj oObj in oHwObjList)
            {
                if (oObj.Localization != eObjectLocalization.Device)
                    continue;

                oSetupAttr = (oObj).WrappedObject.SetupAttribute[((BaseHwObj)oObj).MappedChannelIndex];
                if (oSetupAttr == null)
                    continue;
                // The channel is looked up by the wrapper's current channel number, so the setup
                // states follow whichever channel the scan assigned.
                int chNum = oObj.GetChannel(oObj.MappedChannelIndex);
                oChannelSelected = oOrderChannels.Find(ch => ch.ChannelNumber == chNum);
                oListStates = new List<INameValueCouple<int, string>>();
                foreach (IAnalogExternalDeviceType oExternal in oChannelSelected.SupportedExternalDeviceTypes)
                {
                    oListStates.Add(new NameValueCouple<int, string>(oExternal.Description, oExternal.FwId));                   
                }
                IEnumType oNewEnumType = oTypeBuilder.BuildEnumType(oListStates);                
                IEnumValue originalValue = (oSetupAttr as IItem).Value as IEnumValue;
                (oSetupAttr as IItem).Type = oNewEnumType;

                if (oNewEnumType.States.Find(st => st.Value == originalValue.ToState().Value) != null)
                    (oSetupAttr as IItem).Value = oNewEnumType.CreateValue(originalValue.ToState().Value);
                else
                    (oSetupAttr as IItem).Value = ((IType)oNewEnumType).GetDefault();
            }
        }



        /// <summary>
        /// Depth-first walk in which container elements are recursed into, leaves that are
        /// IHwObject are added, and other leaves are ignored. Every element is cast directly to
        /// IAppObject first, so an element that does not implement it throws InvalidCastException.
        /// </summary>
        private void pScann(IContainerElement oContainer, string sDeviceName)
        {
            IAppObject oAppObj;
            foreach (IApplicationElement oAppElem in oContainer.AppElements)
            {
                oAppObj = (IAppObject)oAppElem;
                if (oAppObj is IContainerElement)
                {
                    this.pScann(oAppObj as IContainerElement, sDeviceName);
                }
                else
                {
                    IHwObject hwObj = oAppObj as IHwObject;
                    if (hwObj != null)                        
                        this.pAddAppObjectToList(hwObj, sDeviceName);
                }
            }
        }

        /// <summary>
        /// Analog and digital input objects get one wrapper built from their first mapped channel
        /// only; digital outputs get one wrapper per mapped channel. Each wrapper's deploy weight
        /// is the count of its kind before it is added, so the first AI gets 0, the second 1, and
        /// so on.
        /// </summary>
        private void pAddAppObjectToList(IHwObject oHwObj, string sDeviceName)
        {
            IChannelSetup oConnection = oHwObj.MappedChannels[0];
            short chNumber = oConnection.ChannelNumber;
            short iValidChNum;
            switch (oConnection.ChannelType)
            {                
                case eChannelSetupType.AnalogInput:
                    AI oAI = new AI(m_ChannelDeployer, eObjectLocalization.Device, sDeviceName, oHwObj);
                    iValidChNum = pGetValidChannelNumber(chNumber, m_SupportedAIChannels, m_UsedAIChannels);  
                    // Only for the device named FXGeneric, the channel number read from the object
                    // before validation is saved under the object's key plus @0.
                    if (sDeviceName == "FXGeneric")//save original channel value
                    {
                        m_Context.AddChannelOriginalValue(oHwObj.Key + "@0", chNumber);
                    }                  
                    // The wrapper receives the validated number, which differs from chNumber when
                    // that channel is not among the supported ones.
                    oAI.SetChannel(0, iValidChNum);                    
                    oAI.SetDeployWeight(this.m_AIs.Count);
                    this.m_AIs.Add(oAI);
                    break;

                case eChannelSetupType.AnalogOutput:
                    AO oAO = new AO(m_ChannelDeployer, eObjectLocalization.Device, sDeviceName, oHwObj);
                    iValidChNum = pGetValidChannelNumber(chNumber, m_SupportedAOChannels, m_UsedAOChannels);
                    if (sDeviceName == "FXGeneric")//save original channel value
                    {
                        m_Context.AddChannelOriginalValue(oHwObj.Key + "@0", chNumber);
                    }
                    oAO.SetChannel(0, iValidChNum);
                    oAO.SetDeployWeight(this.m_AOs.Count);
                    this.m_AOs.Add(oAO);
                    break;

                case eChannelSetupType.DigitalInput:
                    DI oDI = new DI(m_ChannelDeployer, eObjectLocalization.Device, sDeviceName, oHwObj);
                    iValidChNum = pGetValidChannelNumber(chNumber, m_SupportedDIChannels, m_UsedDIChannels);
                    if (sDeviceName == "FXGeneric")//save original channel value
                    {
                        m_Context.AddChannelOriginalValue(oHwObj.Key + "@0", chNumber);
                    }
                    oDI.SetChannel(0, iValidChNum);
                    oDI.SetDeployWeight(this.m_DIs.Count);
                    this.m_DIs.Add(oDI);
                    break;

                case eChannelSetupType.DigitalOutput:
                    //It could be a group of Relay objects (one per MappedChannel)
                    for (int i = 0; i < oHwObj.MappedChannels.Count; i++)
                    {
                        oConnection = oHwObj.MappedChannels[i];
                        chNumber = oConnection.ChannelNumber;
                        // Wrapper i holds mapped channel i, where index 0 is the master and the
                        // rest are children. When the master's SetChannel runs, its siblings are
                        // not yet in m_DOs, so each child keeps the channel validated from its own
                        // mapping.
                        DO oDO = new DO(m_ChannelDeployer, eObjectLocalization.Device, sDeviceName, oHwObj, i, this);
                        iValidChNum = pGetValidChannelNumber(chNumber, m_SupportedDOChannels, m_UsedDOChannels);
                        if (sDeviceName == "FXGeneric")//save original channel value
                        {
                            // Keys carry the mapped channel index, for example key@0 and key@1 for
                            // a two-relay group.
                            m_Context.AddChannelOriginalValue(oHwObj.Key + "@" + i, chNumber);
                        }
                        oDO.SetChannel(0, iValidChNum);
                        oDO.SetDeployWeight(this.m_DOs.Count);
                        this.m_DOs.Add(oDO);
                    }
                    break;
            }
        }

        

        /// <summary>
        /// Scans the supported channels in order, remembering the first one not yet used, and stops
        /// at the requested number if it is supported. Example: with supported 1, 2, 3, used {1}
        /// and a request for 5, nothing matches and the first free channel is 2, so 2 is returned
        /// and recorded. A supported request is returned and recorded even when it is already in
        /// the used list.
        /// </summary>
        private short pGetValidChannelNumber(short chNumber, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oSupportedChannels, List<short> oUsedChannels)
        {
            short iValidChNum = -1; //-1 not found
            short iFirstValidChNum = -1; //-1 not found
            short currChNum = -1;
            foreach (IChannel ch in oSupportedChannels)
            {
                currChNum = (short)ch.ChannelNumber;
                if (iFirstValidChNum == -1 && !oUsedChannels.Contains(currChNum))
                {
                    iFirstValidChNum = currChNum;
                }

                if (chNumber == currChNum)
                {
                    iValidChNum = chNumber;
                    break;
                }
            }

            if (iValidChNum != -1)
            {
                //Valid channel aready mapped
                oUsedChannels.Add(iValidChNum);
            }
            else if (iFirstValidChNum != -1)
            {
                //Return the first available channel among the supported ones
                iValidChNum = iFirstValidChNum;
                oUsedChannels.Add(iValidChNum);
            }
            else
            {
                //All channel are already mapped (cannot be possible in the current context)
                iValidChNum = currChNum;
            }
            // When no supported channel is free and none matches, the last supported channel
            // number is returned without being recorded, or -1 if the device supports no channel
            // of this kind.
            return iValidChNum;
        }

        #endregion ---------------------------------------------------------

        #region ---------------- Internal Methods  ---------------------------
        /// <summary>
        /// Concatenates each object's name and localization, each followed by a bar, in
        /// AllHwObjects order; with no objects the result is empty. For example, two device objects
        /// give Name1Device|Name2Device|.
        /// </summary>
        internal string GetChannelsToken()
        {
            string sToken = "";
            foreach (BaseHwObj oHwapp in this.AllHwObjects)
            {
                sToken = sToken + oHwapp.Name + oHwapp.Localization + "|";
            }
            return sToken;
        }

        #endregion -----------------------------------------------------------






    }
}
