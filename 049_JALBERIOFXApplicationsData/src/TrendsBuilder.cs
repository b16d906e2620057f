/*
 * Builds trend containers for device applications, keyed by device-app key in the dictionary that
 * GetResult returns. AddTrendContainer must run for a key before AddTrend or TryAddTrendEvent uses
 * it. TryAddTrendEvent clones the device's trend event template into the container; the other
 * event methods get that event back through a Handle and edit its states, notifications and
 * priorities. Trend item keys resolve through a retriever built on first use from every device
 * application and from the network profile, both queried from the composite builder.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Events;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Services;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Network;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Application;
using JALBERIO.Utilities.Cloning;


namespace JALBERIO.FX.Applications.Data
{
    public class TrendsBuilder : UnknownBuilder, ITrendsBuilder
    {
        #region Constructors

        public TrendsBuilder()
            : base()
        {
            pInitialize();
        }

        public TrendsBuilder(ICompositeBuilder CompositeBuilder)
            : base(CompositeBuilder)
        {
            pInitialize();
        }

        private void pInitialize()
        {
            m_oDictTrends = new Dictionary<string,ITrendContainer>();
            m_oTrendFactory = FactoryRepository.GetFactory<ITrendFactory>();
            m_oEventFactory = FactoryRepository.GetFactory<IEventFactory>();
            m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
        }

        #endregion

        #region Attributes

        private ITrendFactory m_oTrendFactory;
        private IEventFactory m_oEventFactory;
        private IDeviceFactory m_oDeviceFactory;
        /// <summary>
        /// Keyed by device-app key; the same object is returned by GetResult, so later calls still
        /// change what the caller holds.
        /// </summary>
        private Dictionary<string,ITrendContainer> m_oDictTrends;

        private IKeyRetriever m_oKeyRetriever;
        #endregion

        #region Private Methods

        /// <param name="oEvent">Parent Event</param>
        /// <param name="strStateName">State Name</param>
        /// <param name="ServiceType">Service Type</param>
        /// <param name="strMsg">Service Message</param>
        /// <param name="strDestinationKey">Destination Key</param>
        private void pAddLogicEventStateNotification(ILogicEvent oEvent,
                                             string strStateName,
                                             eServiceType ServiceType,
                                             string strMsg,
                                             string strDestinationKey)
        {
            // A destination key starting with "G" is treated as a group, so "G3" is a group and
            // "U3" is not.
            bool bIsGroup = strDestinationKey.StartsWith("G");
            INotification oNotification = m_oEventFactory.CreateNotification(ServiceType, strMsg, strDestinationKey, bIsGroup);

            // The notification goes to the first state with that name; if no state matches, it is
            // created but attached nowhere.
            foreach (ILogicEventState oState in oEvent.States)
            {
                if (oState.Name == strStateName)
                {
                    oState.Treatments.Add(oNotification);
                    break;
                }
            }
        }


        /// <summary>
        /// Counts the entries first so the array can be sized, then enumerates again to fill it. A
        /// null or empty list gives null rather than an empty array.
        /// </summary>
        private INotificationPriority[] pBuildNotificationPriorities(IEnumerable<INameValueCouple<int,eServiceType>> oPriorityList)
        {
            if (oPriorityList == null)
                return null;

            int nCount = 0;
            foreach (INameValueCouple<int, eServiceType> priority in oPriorityList)
            {
                ++nCount;
            }

            if (nCount == 0)
                return null;

            INotificationPriority[] oNotificationPriority = new INotificationPriority[nCount];

            nCount = 0;
            foreach (INameValueCouple<int, eServiceType> priority in oPriorityList)
            {
                oNotificationPriority[nCount] = m_oEventFactory.CreateNotificationPriority(priority.Name, priority.Value);
                ++nCount;
            }

            return oNotificationPriority;
        }


        /// <summary>
        /// Loads the profile and app objects of each device application and then the network
        /// profile, once, on first access. The device apps builder query is used directly, while
        /// the network profile builder is optional.
        /// </summary>
        private IKeyRetriever KeyRetriever
        {
            get
            {
                if (m_oKeyRetriever == null)
                {
                    m_oKeyRetriever = new KeyRetriever();
                    IUnknownBuilder oUnknownBuilder = this;

                    foreach (IDeviceApplication oDeviceApp in oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>().GetDeviceApplications())
                    {
                        m_oKeyRetriever.LoadDeviceProfile(oDeviceApp.Profile);
                        m_oKeyRetriever.LoadAppObjects(oDeviceApp.AppObjects, eKeyRetrieverParts.All);
                    }
                    INetworkProfileBuilder oNetworkProfileBuilder = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();
                    if (oNetworkProfileBuilder != null)
                    {
                        INetworkProfile oNetworkProfile = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>().GetResult();
                        m_oKeyRetriever.LoadNetworkProfile(oNetworkProfile);
                    }
                }
                return m_oKeyRetriever;
            }
        }

        #endregion




        #region Public Methods

        /// <returns>The map of trend containers</returns>
        public Dictionary<string, ITrendContainer> GetResult()
        {
            return m_oDictTrends;
        }



        public void AddTrendEventStateNotification(IHandle<ITrendEvent> oHandleTrendEvent,
                                             string strStateName,
                                             eServiceType ServiceType,
                                             string strMsg,
                                             string strDestinationKey)
        {
            // The handle must come from TryAddTrendEvent.
            ITrendEvent oTrendEvent = (oHandleTrendEvent as Handle<ITrendEvent>).BoxedObject;
            pAddLogicEventStateNotification(oTrendEvent, strStateName, ServiceType, strMsg, strDestinationKey);
        }


        /// <param name="oHandleTrendEvent">Reference to the Trend Event</param>
        /// <param name="strStateName">State Name</param>
        /// <param name="strParameterKey">Parameter Name</param>
        /// <param name="strParameterValue">Parameter Value</param>
        public void UpdateTrendEventStateParameter(IHandle<ITrendEvent> oHandleTrendEvent, 
            string strStateName, string strParameterKey, string strParameterValue)
        {
            ITrendEvent oTrendEvent = (oHandleTrendEvent as Handle<ITrendEvent>).BoxedObject;

            // Only the first state with the name and its first parameter with the key are updated;
            // the string is parsed by that parameter's type. No match changes nothing.
            foreach (ITrendEventState oState in oTrendEvent.States)
            {
                if (oState.Name == strStateName)
                {
                    foreach (IParameter oParamter in oState.EventParameters)
                    {
                        if (oParamter.Key == strParameterKey)
                        {
                            oParamter.Value = oParamter.Type.CreateValue(strParameterValue);
                            break;
                        }
                    }
                    break;
                }
            }
        }


        /// <param name="oHandleTrendEvent">Reference to the Trend Event</param>
        /// <param name="strStateName">State Name</param>
        /// <param name="bBroadcast">Is Broadcast</param>
        public void UpdateTrendEventState(IHandle<ITrendEvent> oHandleTrendEvent, string strStateName, bool bBroadcast)
        {
            ITrendEvent oTrendEvent = (oHandleTrendEvent as Handle<ITrendEvent>).BoxedObject;

            // Enabling happens here, so a state named in this call becomes enabled whatever
            // broadcast flag is passed.
            foreach (ITrendEventState oState in oTrendEvent.States)
            {
                if (oState.Name == strStateName)
                {
                    oState.IsEnabled = true;
                    oState.IsBroadcast = bBroadcast;
                    break;
                }
            }
        }



        /// <summary>
        /// A second container for the same key makes Dictionary.Add throw.
        /// </summary>
        public void AddTrendContainer(string strDevAppKey, eMeasureSystem MeasureSystem)
        {
            ITrendContainer oTrendContainer = m_oTrendFactory.CreateTrendContainer(MeasureSystem);
            m_oDictTrends.Add(strDevAppKey, oTrendContainer);
        }


        /// <summary>
        /// Returns null when the device has no trend event template. Otherwise the clone is loaded
        /// into the key's container, which must exist or the lookup throws KeyNotFoundException.
        /// </summary>
        public IHandle<ITrendEvent> TryAddTrendEvent(string strDevAppKey, string strDeviceID, string strFwVersion)
        {
            IDevice oDevice = m_oDeviceFactory.CreateDevice(strDeviceID, strFwVersion);
            ITrendEvent oTrendsEventConfiguration = oDevice.TrendsConfiguration.TrendEventTemplate;
            
            if (oTrendsEventConfiguration != null)
            {
                ITrendEvent oTrendEvent = CloningUtility.Clone<ITrendEvent>(oTrendsEventConfiguration);
                m_oDictTrends[strDevAppKey].LoadTrendEvent(oTrendEvent);
                return new Handle<ITrendEvent>() { BoxedObject = oTrendEvent };
            }
            return null;
        }




        public void UpdateTrendEventNotificationPriority(IHandle<ITrendEvent> oHandleTrendEvent,
                                                         IEnumerable<INameValueCouple<int, eServiceType>> oPriorityList)
        {
            ITrendEvent oTrendEvent = (oHandleTrendEvent as Handle<ITrendEvent>).BoxedObject;
            // A null or empty list sets the priorities to null, clearing any set earlier.
            INotificationPriority[] oNotificationPriorities = pBuildNotificationPriorities(oPriorityList);
            oTrendEvent.NotificationPriorities = oNotificationPriorities;
        }



        public IHandle<ITrend> AddTrend(string strDevAppKey, string strDisplayName, eTrendMode TrendMode, int nSamplePeriod, string strItemKey)
        {
            // The trend takes its unit system from the container, fixed when AddTrendContainer
            // ran.
            ITrendContainer oTrendContainer = m_oDictTrends[strDevAppKey];
            eMeasureSystem MeasureSystem = oTrendContainer.UnitSystem;
            IApplicationItem oAppItem = KeyRetriever.GetItem(strItemKey);
            ITrend oTrend = m_oTrendFactory.CreateTrend(strDisplayName, TrendMode, nSamplePeriod, MeasureSystem, oAppItem);

            oTrendContainer.Trends.Add(oTrend);

            return new Handle<ITrend>() { BoxedObject = oTrend };
        }

        /// <summary>
        /// Replaces any start condition set earlier on the same trend.
        /// </summary>
        public void AddStartCondition(IHandle<ITrend> oHandleTrend, string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue)
        {
            ITrend oTrend = (oHandleTrend as Handle<ITrend>).BoxedObject;
            ITriggerCondition oTriggerCondition = m_oTrendFactory.CreateTrendCondition(strItemKey, TriggerConditionType, nValue);
            oTrend.StartCondition = oTriggerCondition;
        }
        /// <summary>
        /// Replaces any stop condition set earlier on the same trend.
        /// </summary>
        public void AddStopCondition(IHandle<ITrend> oHandleTrend, string strItemKey, eTriggerConditionType TriggerConditionType, byte nValue)
        {
            ITrend oTrend = (oHandleTrend as Handle<ITrend>).BoxedObject;
            ITriggerCondition oTriggerCondition = m_oTrendFactory.CreateTrendCondition(strItemKey, TriggerConditionType, nValue);
            oTrend.StopCondition = oTriggerCondition;
        }
        #endregion



        #region Handle

        /// <summary>
        /// A plain box through which events and trends are handed out and later passed back in.
        /// </summary>
        private class Handle<T> : IHandle<T> where T : class
        {
            #region Attributes

            private T m_oBoxedObject = null;
            #endregion

            #region Public Properties

            public T BoxedObject
            {
                get { return m_oBoxedObject; }
                set { m_oBoxedObject = value; }
            }
            #endregion
        }

        #endregion
    }
}
