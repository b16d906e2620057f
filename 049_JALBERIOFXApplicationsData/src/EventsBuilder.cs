/*
 * Builds logic and system events for each device application key, and lets callers adjust event
 * states and attach notifications to them through handles. A list must be opened with AddEventList
 * before events are added for that key, because AddLogicEvent and AddSystemEvent index the
 * dictionary directly. Logic events find their item through a key retriever that is filled lazily
 * from the device applications builder and, when present, the network profile builder, both
 * reached through QueryInterface. Handles returned by the add and update methods wrap the created
 * objects and are unwrapped again by later calls. GetResult returns the dictionary itself.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Events;
using JALBERIO.Common.Network;
using JALBERIO.Common.Trends;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Types;
using JALBERIO.Common.Services;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Applications.Data
{
   public class EventsBuilder : UnknownBuilder, IEventsBuilder
   {
      #region member variables

      IEventFactory m_oEventFactory;
      JALBERIO.Common.Devices.IDeviceFactory m_oDeviceFactory;

      /// <summary>
      /// Maps a device application key to its events; entries are created only by AddEventList.
      /// </summary>
      Dictionary<string, IList<IEvent>> m_oDictEvents;
      /// <summary>
      /// Null until KeyRetriever is first read.
      /// </summary>
      IKeyRetriever m_oKeyRetriever;

      #endregion member variables

      #region constructor

      public EventsBuilder()
      {
         pInitialize();
      }

      public EventsBuilder(ICompositeBuilder CompositeBuilder)
         : base(CompositeBuilder)
      {
         pInitialize();
      }

      #endregion constructor

      #region methods

      private void pInitialize()
      {
         m_oDictEvents = new Dictionary<string, IList<IEvent>>();
         m_oEventFactory = FX.Common.FactoryRepository.GetFactory<IEventFactory>();
         m_oDeviceFactory = FX.Common.FactoryRepository.GetFactory<JALBERIO.Common.Devices.IDeviceFactory>();
      }

      /// <summary>
      /// Walks the sequence twice, once to count and once to fill an array of that size, so it must
      /// yield the same items both times. A null or empty sequence gives null rather than an empty
      /// array. Example: two couples give a two-element array in enumeration order, each entry
      /// created from that couple's Name and Value.
      /// </summary>
      private INotificationPriority[] pBuildNotificationPriorities(IEnumerable<INameValueCouple<int, eServiceType>> oPriorityList)
      {
         if (oPriorityList == null)
         {
            return null;
         }
         int nCount = 0;
         foreach (INameValueCouple<int, eServiceType> oPriority in oPriorityList)
         {
            nCount++;
         }
         if (nCount == 0)
         {
            return null;
         }
         INotificationPriority[] oReturnList = new INotificationPriority[nCount];
         nCount = 0;
         foreach (INameValueCouple<int, eServiceType> oPriority in oPriorityList)
         {
            oReturnList[nCount] = m_oEventFactory.CreateNotificationPriority(oPriority.Name, oPriority.Value);
            nCount++;
         }
         return oReturnList;
      }


      /// <summary>
      /// On first use it is loaded with every device application's profile and all of its app
      /// objects, plus the network profile when that builder is found. The device applications
      /// builder is required. Device applications added after the first read are not loaded.
      /// </summary>
      private IKeyRetriever KeyRetriever
      {
         get
         {
            if (m_oKeyRetriever == null)
            {
               m_oKeyRetriever = new JALBERIO.FX.Common.KeyRetriever();
               IUnknownBuilder oUnknownBuilder = this;
               IDeviceAppsBuilder oDevAppReader = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
               IEnumerable<IDeviceApplication> oDevApps = oDevAppReader.GetDeviceApplications();
               foreach (IDeviceApplication oDeviceApp in oDevApps)
               {
                  m_oKeyRetriever.LoadDeviceProfile(oDeviceApp.Profile);
                  m_oKeyRetriever.LoadAppObjects(oDeviceApp.AppObjects, eKeyRetrieverParts.All);
               }
               INetworkProfileBuilder oNetProfReader = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();
               if (oNetProfReader != null)
               {
                  INetworkProfile oNetworkProfile = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>().GetResult();
                  m_oKeyRetriever.LoadNetworkProfile(oNetworkProfile);
               }
            }
            return m_oKeyRetriever;
         }
      }
      #region IEventsBuilder Members

      /// <summary>
      /// A key that already exists is ignored, so its current list and events are kept.
      /// </summary>
      public void AddEventList(string strDevAppKey)
      {
         if (m_oDictEvents.ContainsKey(strDevAppKey) == false)
         {
            m_oDictEvents.Add(strDevAppKey, new List<IEvent>());
         }
      }

      Dictionary<string, IList<IEvent>> IEventsBuilder.GetResult()
      {
         return m_oDictEvents;
      }

      /// <summary>
      /// The priorities are built first, then an Exception is thrown if strItemKey does not resolve
      /// to an item. The event is created from the name and item, given the priorities and the
      /// three flags, and appended to the list for strDevAppKey, which must already exist.
      /// </summary>
      public IHandle<ILogicEvent> AddLogicEvent(string strDevAppKey, string strEventName,
                                                string strItemKey, 
                                                IEnumerable<INameValueCouple<int, JALBERIO.Common.Services.eServiceType>> oPriorityList,
                                                bool bSendUI, bool bBroadcast, bool bAckReq
                                                )
      {
         INotificationPriority[] oNotificationPriorities = pBuildNotificationPriorities(oPriorityList);
         IApplicationItem oItem = KeyRetriever.GetItem(strItemKey);
         if (oItem == null)
         {
            throw new Exception("EventsBuilder.AddLogicEvent() - Item with key \"" + strItemKey + "\" not found");
         }
         ILogicEvent oLogicEvent = m_oEventFactory.CreateLogicEvent(strEventName, oItem, false);
         oLogicEvent.NotificationPriorities = oNotificationPriorities;
         oLogicEvent.SendUI = bSendUI;
         oLogicEvent.Broadcast = bBroadcast;
         oLogicEvent.AckRequired = bAckReq;

         m_oDictEvents[strDevAppKey].Add(oLogicEvent);

         IHandle<ILogicEvent> oLogicEventHandle = new Handle<ILogicEvent>() { BoxedObject = oLogicEvent };
         return oLogicEventHandle;
      }

      /// <summary>
      /// The handle must come from this builder. The first state whose Value equals nStateValue is
      /// changed in place, and no new state is created. An Exception is thrown when no state
      /// matches. The returned handle wraps that same state and is what
      /// AddLogicEventStateNotification expects.
      /// </summary>
      public IHandle<ILogicEventState> UpdateLogicEventState(IHandle<ILogicEvent> oHandleEvent, int nStateValue, string strDisplayName, bool bEnabled)
      {
         Handle<ILogicEvent> oHnd = oHandleEvent as Handle<ILogicEvent>;
         ILogicEvent oLogicEvent = oHnd.BoxedObject;

         ILogicEventState oLogicState = null;
         foreach (ILogicEventState oState in oLogicEvent.States)
         {
            if (oState.Value == nStateValue)
            {
               oLogicState = oState;
               break;
            }
         }
         if (oLogicState == null)
         {
            throw new Exception("EventsBuilder.UpdateLogicEventState() - State not found");
         }
         oLogicState.IsEnabled = bEnabled;
         oLogicState.DisplayName = strDisplayName;
         
         Handle<ILogicEventState> oHandle = new Handle<ILogicEventState>() { BoxedObject = oLogicState };

         return oHandle;
      }

      /// <summary>
      /// Returns null and adds nothing when the device built from strDeviceID and strDeviceFwVer
      /// has no events configuration or no system event template. The name is written onto the
      /// template before cloning, so the clone carries it. The clone then receives the flags and
      /// priorities and goes into the list for strDevAppKey, which must already exist.
      /// </summary>
      public IHandle<ILogicEvent> AddSystemEvent(string strDevAppKey, string strEventName, 
                                                 string strDeviceID, string strDeviceFwVer, 
                                                 IEnumerable<INameValueCouple<int, JALBERIO.Common.Services.eServiceType>> oPriorityList,
                                                 bool bSendUI, bool bBroadcast
                                                )
      {
         INotificationPriority[] oNotificationPriorities = pBuildNotificationPriorities(oPriorityList);
         JALBERIO.Common.Devices.IDevice oDevice = m_oDeviceFactory.CreateDevice(strDeviceID, strDeviceFwVer);
         if (oDevice.EventsConfiguration == null)
         {
            return null;
         }
         ILogicEvent oTmpSysEvent = oDevice.EventsConfiguration.SystemEventTemplate;
         if (oTmpSysEvent == null)
         {
            return null;
         }
         
         oTmpSysEvent.Name = strEventName;
         ILogicEvent oLogicEvent = CloningUtility.Clone<ILogicEvent>(oTmpSysEvent);
         oLogicEvent.SendUI = bSendUI;
         oLogicEvent.Broadcast = bBroadcast;
         oLogicEvent.NotificationPriorities = oNotificationPriorities;
         m_oDictEvents[strDevAppKey].Add(oLogicEvent);

         IHandle<ILogicEvent> oLogicEventHandle = new Handle<ILogicEvent>() { BoxedObject = oLogicEvent };
         return oLogicEventHandle;
      }

      #region fx2 add ctor param: strDestinationKey
      /// <summary>
      /// A destination key that starts with G is passed as a group key, so G7 gives true and 7
      /// gives false. Each call appends one more notification to the state's treatments.
      /// </summary>
      public void AddLogicEventStateNotification(IHandle<ILogicEventState> oHandleEventState, 
                                                 eServiceType ServiceType, string strMsg, string strDestinationKey)
      {
         Handle<ILogicEventState> oHandle = oHandleEventState as Handle<ILogicEventState>;
         ILogicEventState oLogicEventState = oHandle.BoxedObject;

         bool bIsGroupKey = strDestinationKey.StartsWith("G");
         INotification oNotification = m_oEventFactory.CreateNotification(ServiceType, strMsg, strDestinationKey, bIsGroupKey);
         oLogicEventState.Treatments.Add(oNotification);

      }
      #endregion fx2 add ctor param: strDestinationKey


      #endregion IEventsBuilder Members

      #endregion methods

      #region nested types

      private class Handle<T> : IHandle<T>
         where T : class
      {
         #region properties


         public T BoxedObject { get; set; }


         #endregion properties
      }
      #endregion nested types

   }
}
