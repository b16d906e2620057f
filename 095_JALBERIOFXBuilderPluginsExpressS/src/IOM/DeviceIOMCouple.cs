/*
 * Pairs one device with an ordered list of IOM models and works out whether their combined
 * channels can hold an application's I/O. The constructor wraps each IOM model in an
 * IOMApplicationModel, and the channel-count properties add the device's own AI/AO/DI/DO channels
 * to sums over those IOMs. ValidateNumberOfChannels compares the application's used channels and
 * the hardware objects against these totals and returns a flag set of shortfalls. Along the way it
 * marks each hardware object as fixed on the device or movable to an IOM. CalculateIOMChannels
 * stores how many channels of each type must move to IOMs and derives an IOM object count, which
 * the ExternalChannelRequest and NumberOf… properties then expose.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Application;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Devices.IOMs;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.IOM
{
    public class DeviceIOMCouple
    {
        private IDevice m_Device;
        /// <summary>
        /// Stays null when the constructor gets a null sequence, so every reader checks for null
        /// and treats that as no IOMs.
        /// </summary>
        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOMApplicationModel> m_IOMs;
        /// <summary>
        /// Holds all-zero counts and a null SetupToIOM until CalculateIOMChannels assigns it.
        /// </summary>
        private IOMChannelRequest m_IOMChannelRequest;
        private int m_numberOfIOMObject;

        /// <summary>
        /// Each value is a distinct bit, so ValidateNumberOfChannels can OR several shortfalls into
        /// one result; None means every check passed.
        /// </summary>
        [Flags()]
        public enum eValidationIOError
        {
            None = 0x0,
            AI = 0x1,
            AO = 0x2,
            DI = 0x4,
            DO = 0x8,
            UI = 0x10,
            ExternalAO = 0x20,
            Fixed_AI = 0x40,
            Fixed_AO = 0x80,
            Fixed_DI = 0x100,
            Fixed_DO = 0x200
        }

        /// <summary>
        /// Orders IOMs by their Model value, so Equals and GetHashCode build their keys from the
        /// same sequence whatever order the IOMs were supplied in.
        /// </summary>
        private class IOMComparer : IComparer<IOMApplicationModel>
        {
            public int Compare(IOMApplicationModel x, IOMApplicationModel y)
            {
                return x.IOM.Model.CompareTo(y.IOM.Model);
            }
        }
        /// <summary>
        /// Orders couples by ToString, which uses the device name and IOM list but not the firmware
        /// version.
        /// </summary>
        public class DeviceConfigurationComparer : IComparer<DeviceIOMCouple>
        {
            public int Compare(DeviceIOMCouple x, DeviceIOMCouple y)
            {
                return x.ToString().CompareTo(y.ToString());
            }
        }

        /// <summary>
        /// Number of channels of each type that cannot fit on the device and must go to IOMs, each
        /// at least zero, plus the setup list it was computed from.
        /// </summary>
        public struct IOMChannelRequest
        {
            public int AI;
            public int DI;
            public int AO;
            public int DO;
            public List<HwConfigurationFilter.ExternalSetupInfo> SetupToIOM;
        }

        #region ctors
        /// <summary>
        /// A null iomDevices leaves the IOM list null. Otherwise each model gets an index equal to
        /// its position in the enumeration, starting at 0.
        /// </summary>
        public DeviceIOMCouple(IDevice oDevice, IEnumerable<IIOMModel> iomDevices)
        {
            m_Device = oDevice;
            if (iomDevices != null)
            {
                List<IOMApplicationModel> oIOMApplicationModels = new List<IOMApplicationModel>();
                int index = 0;
                foreach (var item in iomDevices)
                {
                    oIOMApplicationModels.Add(new IOMApplicationModel(index++,item));
                }
                if (iomDevices != null)
                    m_IOMs = new ReadOnlyList<IOMApplicationModel>(oIOMApplicationModels);
            }
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Two couples are equal when device name plus firmware version plus the model-sorted IOM
        /// list give the same string. Any object that is not a DeviceIOMCouple, including null, is
        /// unequal.
        /// </summary>
        public override bool Equals(object obj)
        {
            bool result = false;
            DeviceIOMCouple other = obj as DeviceIOMCouple;
            if (other != null)
            {
                string thisKey = m_Device.Name + m_Device.FWVersion;
                string objKey = other.m_Device.Name + other.m_Device.FWVersion;
                if (m_IOMs != null)
                {
                    List<IOMApplicationModel> sortListIOM = new List<IOMApplicationModel>(m_IOMs);
                    sortListIOM.Sort(new IOMComparer());
                    thisKey += new ReadOnlyList<IOMApplicationModel>(sortListIOM);
                }
                if (other.m_IOMs != null)
                {
                    List<IOMApplicationModel> sortListIOM = new List<IOMApplicationModel>(other.m_IOMs);
                    sortListIOM.Sort(new IOMComparer());
                    objKey += new ReadOnlyList<IOMApplicationModel>(sortListIOM);
                }
                result = thisKey.Equals(objKey);
            }
            return result;
        }

        /// <summary>
        /// Builds the same key as Equals, so equal couples hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            string key = m_Device.Name + m_Device.FWVersion;
            if (m_IOMs != null)
            {
                List<IOMApplicationModel> sortListIOM = new List<IOMApplicationModel>(m_IOMs);
                sortListIOM.Sort(new IOMComparer());
                key += new ReadOnlyList<IOMApplicationModel>(sortListIOM);
            }
            return key.GetHashCode();
        }

        public override string ToString()
        {
            string result = m_Device.Name;
            if (m_IOMs != null)
            {
                result += " " + m_IOMs.ToString();
            }
            return result;
        }
        #endregion

        /// <summary>
        /// Zero counts until CalculateIOMChannels has run.
        /// </summary>
        public IOMChannelRequest ExternalChannelRequest
        {
            get { return m_IOMChannelRequest; }
        }

        public int NumberOfAddedIOMObjects
        {
            get { return m_numberOfIOMObject; }
        }

        /// <summary>
        /// Sum of the four per-type counts in the last channel request. For example AI 2, DI 0, AO
        /// 1, DO 3 gives 6.
        /// </summary>
        public int NumberOfRemovedObjects
        {
            get { return m_IOMChannelRequest.AI + m_IOMChannelRequest.DI + m_IOMChannelRequest.AO + m_IOMChannelRequest.DO; }
        }

        public int NumberOfIOM
        {
            get
            {
                int numberOfIOM = 0;
                if (m_IOMs != null)
                {
                    numberOfIOM = m_IOMs.Count;
                }
                return numberOfIOM;
            }
        }

        public bool IsCFMTargetDevice
        {
            get { return m_Device.IsConfigurableMethodTarget; }
        }

        /// <summary>
        /// One "[model] " entry per IOM in list order, with a trailing space. It is empty when
        /// there are no IOMs.
        /// </summary>
        public string IOMCombination
        {
            get
            {
                string str = string.Empty; ;
                if (m_IOMs != null)
                {
                    foreach (IOMApplicationModel item in m_IOMs)
                    {
                        str += "[" + item.IOM.Model + "] ";
                    }
                }
                return str;
            }
        }

        #region Properties

        public IDevice FxDevice
        {
            get { return m_Device; }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IOMApplicationModel> IOMs
        {
            get { return m_IOMs; }
        }

        public int MaxNumEvents
        {
            get { return m_Device.MaxNumEvents; }
        }

        public int MaxNumTrends
        {
            get { return m_Device.MaxNumTrends; }
        }

        public int MaxNumObjects
        {
            get { return m_Device.MaxNumObjects; }
        }

        public int MaxRoomSensorInstances
        {
            get { return m_Device.MaxRoomSensorInstances; }
        }

        /// <summary>
        /// Counts only the IOMs' universal inputs; the device contributes none.
        /// </summary>
        public int NumberOfPureUIChannels
        {
            get { return NumberOfIomUIChannels; }
        }

        /// <summary>
        /// Only the device's own AI channels, unlike MaxNumberOfAIChannels, which adds IOM
        /// universal inputs.
        /// </summary>
        public int NumberOfPureAIChannels
        {
            get
            {
                int result = m_Device.NumberOfAIChannels;
                return result;
            }
        }

        public int NumberOfPureDIChannels
        {
            get
            {
                int result = m_Device.NumberOfDIChannels;
                result += NumberOfIomDIChannels;
                return result;
            }
        }

        /// <summary>
        /// Universal inputs can act as analog inputs, so the IOM UI sum is added to the device AI
        /// count.
        /// </summary>
        public int MaxNumberOfAIChannels
        {
            get
            {
                int result = m_Device.NumberOfAIChannels;
                result += NumberOfIomUIChannels;
                return result;
            }
        }

        public int NumberOfAOChannels
        {
            get
            {
                int result = m_Device.NumberOfAOChannels;
                result += NumberOfIomAOChannels;
                return result;
            }
        }

        /// <summary>
        /// Counts device DIs, IOM DIs and IOM universal inputs. For example 4 + 8 + 6 gives 18.
        /// </summary>
        public int MaxNumberOfDIChannels
        {
            get
            {
                int result = m_Device.NumberOfDIChannels;
                result += NumberOfIomDIChannels;
                result += NumberOfIomUIChannels;
                return result;
            }
        }

        public int NumberOfDOChannels
        {
            get
            {
                int result = m_Device.NumberOfDOChannels;
                result += NumberOfIomDOChannels;
                return result;
            }
        }

        public bool SupportsObject(string objSwId)
        {
            return m_Device.Objects.Contains(objSwId);
        }

        public bool SupportsSNVT(Common.Types.ITypeInfo ti)
        {
            return m_Device.SupportedSNVTs.Contains(ti);
        }

        /// <summary>
        /// Each of the four IOM sums below walks the IOM list and returns 0 when there are no IOMs.
        /// </summary>
        public int NumberOfIomUIChannels
        {
            get
            {
                int result = 0;
                if (m_IOMs != null)
                {
                    foreach (IOMApplicationModel item in m_IOMs)
                    {
                        result += item.IOM.NumberOfUniversalInputs;
                    }
                }
                return result;
            }
        }

        public int NumberOfIomDIChannels
        {
            get
            {
                int result = 0;
                if (m_IOMs != null)
                {
                    foreach (IOMApplicationModel item in m_IOMs)
                    {
                        result += item.IOM.NumberOfDigitalInput;
                    }
                }
                return result;
            }
        }

        public int NumberOfIomAOChannels
        {
            get
            {
                int result = 0;
                if (m_IOMs != null)
                {
                    foreach (IOMApplicationModel item in m_IOMs)
                    {
                        result += item.IOM.NumberOfAnalogOutput;
                    }
                }
                return result;
            }
        }

        public int NumberOfIomDOChannels
        {
            get
            {
                int result = 0;
                if (m_IOMs != null)
                {
                    foreach (IOMApplicationModel item in m_IOMs)
                    {
                        result += item.IOM.NumberOfDigitalOutput;
                    }
                }
                return result;
            }
        }

        #endregion

        /// <summary>
        /// Checks capacity against the statistics of the first device application in the template.
        /// This has side effects: the GetUnmoveableObjects calls rewrite IsDeviceFixed,
        /// ExternalIndex or IOMEquivalentObject on every AI, AO, DI and DO hardware object.
        /// </summary>
        internal eValidationIOError ValidateNumberOfChannels(ExpressContext oContext, List<HwConfigurationFilter.ExternalSetupInfo> setupToIOMSet)
        {
            IDeviceApplication oDeviceApplication = oContext.ApplicationTemplate.DeviceApplications[0] as IDeviceApplication;
            IContainerElementStatistics info = (oDeviceApplication as IContainerElement).Statistics;

            int requiredAI = info.UsedAIChannels.Count;
            int requiredAO = info.UsedAOChannels.Count;
            int requiredDI = info.UsedDIChannels.Count;
            int requiredDO = info.UsedDOChannels.Count;

            int numberOfFixedAIChannels = 0;
            int numberOfFixedAOChannels = 0;
            int numberOfFixedDIChannels = 0;
            int numberOfFixedDOChannels = 0;
            int numberOfNotUniversalDI = 0;


            // Objects with no IOM equivalent must stay on the device, so their counts are later
            // checked against the device's own channels only.
            numberOfFixedAIChannels = GetUnmoveableObjects(oContext.HwObjectContainer.AIs);
            numberOfFixedAOChannels = GetUnmoveableObjects(oContext.HwObjectContainer.AOs);
            numberOfFixedDIChannels = GetUnmoveableObjects(oContext.HwObjectContainer.DIs);
            numberOfFixedDOChannels = GetUnmoveableObjects(oContext.HwObjectContainer.DOs);
            numberOfNotUniversalDI = GetNotUniversalDI(oContext.HwObjectContainer.DIs);



            eValidationIOError result = eValidationIOError.None;

            // External setup entries are split by direction and type: digital inputs are counted
            // against IOM universal inputs, and analog outputs against IOM analog outputs.
            int numberOfExternalIODevices = setupToIOMSet.FindAll(esi => { return esi.ChannelDirection == eChannelDirection.Input && esi.ChannelType == eChannelType.Digital; }).Count;
            int numberOfExternalOutputs = setupToIOMSet.FindAll(esi => { return esi.ChannelDirection == eChannelDirection.Output && esi.ChannelType == eChannelType.Analog; }).Count;

            if (numberOfExternalIODevices > NumberOfIomUIChannels)
            {
                result = result | eValidationIOError.UI;
            }
            if (numberOfExternalOutputs > NumberOfIomAOChannels)
            {
                result = result | eValidationIOError.ExternalAO;
            }
            if (requiredAO > NumberOfAOChannels)
            {
                result = result | eValidationIOError.AO;
            }
            if (requiredDO > NumberOfDOChannels)
            {
                result = result | eValidationIOError.DO;
            }
            if (requiredAI > MaxNumberOfAIChannels)
            {
                result = result | eValidationIOError.AI;
            }
            if (requiredDI > MaxNumberOfDIChannels)
            {
                result = result | eValidationIOError.DI;
            }
            // The Fixed_* checks use only m_Device counts, because objects with no IOM equivalent
            // cannot use IOM channels.
            if (numberOfFixedAOChannels > m_Device.NumberOfAOChannels)
            {
                result = result | eValidationIOError.Fixed_AO;
            }
            if (numberOfFixedDOChannels > m_Device.NumberOfDOChannels)
            {
                result = result | eValidationIOError.Fixed_DO;
            }
            if (numberOfFixedAIChannels > m_Device.NumberOfAIChannels)
            {
                result = result | eValidationIOError.Fixed_AI;
            }
            if (numberOfFixedDIChannels > m_Device.NumberOfDIChannels)
            {
                result = result | eValidationIOError.Fixed_DI;
            }
            // A second way to raise Fixed_DI: DIs with a fixed channel must fit into device plus
            // IOM DI channels, which exclude universal inputs.
            if (numberOfNotUniversalDI > NumberOfPureDIChannels)
            {
                result = result | eValidationIOError.Fixed_DI;
            }
            // Inputs share a combined pool. For example 6 AI + 10 DI against device AI 4 + pure DI
            // 8 + UI 2 gives 16 > 14, so the UI flag is set.
            if (requiredAI + requiredDI > NumberOfPureAIChannels + NumberOfPureDIChannels + NumberOfPureUIChannels)
            {
                result = result | eValidationIOError.UI;
            }
            return result;
        }

        /// <summary>
        /// Counts DIs whose HasFixedChannel is true. A null result from FindAll counts as zero.
        /// </summary>
        private int GetNotUniversalDI(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DI> oDIs)
        {
            int numberOfNotUniversalDI = 0;
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<DI> nonUniversalDI = oDIs.FindAll(delegate(DI oDI) { return oDI.HasFixedChannel; });
            if (nonUniversalDI != null)
            {
                numberOfNotUniversalDI = nonUniversalDI.Count;
            }
            return numberOfNotUniversalDI;
        }

        /// <summary>
        /// Each element is cast to BaseHwObj, so a different element type throws
        /// InvalidCastException. For each object the IOMs are searched in list order, and the first
        /// one that offers an equivalent for its SwId wins. With no IOMs every object counts as
        /// unmoveable.
        /// </summary>
        public int GetUnmoveableObjects(System.Collections.IEnumerable oHwObjects)
        {
            int result = 0;
            foreach (BaseHwObj hwObj in oHwObjects)
            {
                IIOMObjectTemplate iomObject = null;
                if (m_IOMs != null)
                {
                    foreach (var item in m_IOMs)
                    {
                        iomObject = item.IOM.GetIOMEquivalentObject(hwObj.SwId);
                        if (iomObject != null)
                            break;
                    }
                }
                if (iomObject == null)
                {
                    // Pins the object to the device's supported channels and clears any external
                    // index with -1.
                    hwObj.IsDeviceFixed = true; //do not move
                    hwObj.ExternalIndex = -1;
                    hwObj.SetLocalization(eObjectLocalization.Device, m_Device.SupportedChannels);
                    result++;
                }
                else
                {
                    // Stores the matched IOM template so later placement can move the object to
                    // that IOM.
                    hwObj.IsDeviceFixed = false; //could be moved to IOM
                    hwObj.IOMEquivalentObject = iomObject;
                }
            }
            return result;
        }

        /// <summary>
        /// Must run before ExternalChannelRequest, NumberOfRemovedObjects and
        /// NumberOfAddedIOMObjects give meaningful values.
        /// </summary>
        internal void CalculateIOMChannels(IContainerElementStatistics info, ExpressContext oContext, List<HwConfigurationFilter.ExternalSetupInfo> setupToIOMSet)
        {
            m_IOMChannelRequest = pGetGlobalChannelRequest(info.UsedAIChannels.Count, info.UsedAOChannels.Count, info.UsedDIChannels.Count, info.UsedDOChannels.Count, setupToIOMSet);

            // Each channel moved to an IOM adds one interface output per non-internal output of
            // the matching IOM template.
            int size =
                pCalculateInterfaceOutputNumber(oContext.IomObjectsTemplates.IomAI) * m_IOMChannelRequest.AI +
                pCalculateInterfaceOutputNumber(oContext.IomObjectsTemplates.IomAO) * m_IOMChannelRequest.AO +
                pCalculateInterfaceOutputNumber(oContext.IomObjectsTemplates.IomDI) * m_IOMChannelRequest.DI +
                pCalculateInterfaceOutputNumber(oContext.IomObjectsTemplates.IomDO) * m_IOMChannelRequest.DO;

            // Integer division plus one always gives at least 1. For example size 0 gives 1, size
            // 40 gives 2, and size 66 gives 3.
            m_numberOfIOMObject = (size / 33) + 1;
        }

        /// <summary>
        /// Counts only the outputs whose IsInternal is false.
        /// </summary>
        private int pCalculateInterfaceOutputNumber(Common.Objects.IAppObject oAppObject)
        {
            return oAppObject.Outputs.FindAll((IOutput o) => { return !o.IsInternal; }).Count;
        }

        /// <summary>
        /// Computes each type's shortfall as required minus device channels. AI and AO are raised
        /// to at least the number of matching setup entries, and negatives become 0. For example
        /// required AI 10, device AI 8 and 3 digital-input setups give a shortfall of 2, raised to
        /// 3. Required DO 4 against device DO 6 gives -2, so DO is 0.
        /// </summary>
        private IOMChannelRequest pGetGlobalChannelRequest(int requiredAI, int requiredAO, int requiredDI, int requiredDO, List<HwConfigurationFilter.ExternalSetupInfo> setupToIOMSet)
        {
            int setupIOMAI = setupToIOMSet.FindAll(esi => { return esi.ChannelDirection == eChannelDirection.Input && esi.ChannelType == eChannelType.Digital; }).Count;
            int setupIOMAO = setupToIOMSet.FindAll(esi => { return esi.ChannelDirection == eChannelDirection.Output && esi.ChannelType == eChannelType.Analog; }).Count;

            int channelsAI = requiredAI - m_Device.NumberOfAIChannels;
            int channelsDI = requiredDI - m_Device.NumberOfDIChannels;
            int channelsAO = requiredAO - m_Device.NumberOfAOChannels;
            int channelsDO = requiredDO - m_Device.NumberOfDOChannels;

            if (channelsAI < setupIOMAI)
            {
                channelsAI = setupIOMAI;
            }

            if (channelsAO < setupIOMAO)
            {
                channelsAO = setupIOMAO;
            }

            return new IOMChannelRequest()
            {
                SetupToIOM = setupToIOMSet,
                AI = channelsAI > 0 ? channelsAI : 0,
                DI = channelsDI > 0 ? channelsDI : 0,
                AO = channelsAO > 0 ? channelsAO : 0,
                DO = channelsDO > 0 ? channelsDO : 0,
            };
        }

        /// <summary>
        /// Restores every IOM's free-channel counters to its model's full capacity, so a new
        /// placement pass starts from empty IOMs.
        /// </summary>
        internal void ResetChannelUsage()
        {
            if (m_IOMs != null)
            {
                foreach (IOMApplicationModel item in m_IOMs)
                {
                    item.ResetChannelUsage();
                }
            }
        }
    }
}
