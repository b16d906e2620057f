/*
 * Collects display applications by device application key, and each key holds at most one local
 * and one remote display. The display factories are loaded on the first AddDisplay. The first read
 * of FxApplication assembles a full application from the sibling builders reached through
 * QueryInterface on this builder: header, network profile, services, hardware resources, address
 * book, and device applications with their events and trends. That application is built once and
 * reused. Each display is created for a device application taken from it, through a display
 * control application that wraps both. GetResult hands back the dictionary being filled.
 */
using System;
using System.Collections.Generic;
using System.Xml;


using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Events;
using JALBERIO.Common.Network;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Applications.Data
{
   public class DisplaysBuilder : UnknownBuilder, IDisplaysBuilder
   {
      #region member variables

      IDisplayApplicationFactory m_oDisplayApplicationFactory;
      /// <summary>
      /// Keyed by device application key; an entry is created the first time a display for that key
      /// is added.
      /// </summary>
      Dictionary<string, IDisplays> m_oDictDisplays;

      JALBERIO.Common.Application.IApplicationFactory m_oApplicationFactory;
      IDisplayProfileFactory m_oDisplayProfileFactory;

      #endregion member variables

      #region constructor

      public DisplaysBuilder()
      {
         pInitialize();
      }

      public DisplaysBuilder( ICompositeBuilder CompositeBuilder
                            ) : base(CompositeBuilder
                            )
      {
         pInitialize();
      }
      #endregion constructor

      #region methods

      private void pInitialize()
      {
         m_oDictDisplays = new Dictionary<string, IDisplays>();
      }

      /// <summary>
      /// The display factories are fetched when the first display is added, so files without
      /// displays load where no display plug-in is installed.
      /// </summary>
      private void pInitializeFactories()
      {
         m_oApplicationFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<JALBERIO.Common.Application.IApplicationFactory>();
         m_oDisplayApplicationFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<JALBERIO.Common.Displays.IDisplayApplicationFactory>();
         m_oDisplayProfileFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<IDisplayProfileFactory>();
      }


      /// <summary>
      /// Cache behind FxApplication; it stays null until the first display is added.
      /// </summary>
      IApplication m_oFxApp = null;

      /// <summary>
      /// Each sibling builder listed here is required, and a missing one throws an Exception that
      /// names it. The header is read first because the application is created from it. Profile,
      /// services, hardware resources and address book are loaded next. Then each device
      /// application is added and given the events and trends stored under its Key. Keys without
      /// events or trends are skipped rather than loaded with an empty list.
      /// </summary>
      private JALBERIO.Common.Application.IApplication pBuildApplication4Display(IUnknownBuilder oUnknownBuilder)
      {
         IApplicationFactory oFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<IApplicationFactory>();

         IApplicationHeaderBuilder oAppHeaderBuilder = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>();
         INetworkProfileBuilder oNetworkProfileBuilder = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();
         IDeviceAppsBuilder oDeviceAppsBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
         IEventsBuilder oEventBuilder = oUnknownBuilder.QueryInterface<IEventsBuilder>();
         ITrendsBuilder oTrendsBuilder = oUnknownBuilder.QueryInterface<ITrendsBuilder>();
         IServicesBuilder oServicesBuilder = oUnknownBuilder.QueryInterface<IServicesBuilder>();
         IHwResourcesBuilder oHwResourcesBuilder = oUnknownBuilder.QueryInterface<IHwResourcesBuilder>();
         IAddressBookBuilder oAddressBookBuilder = oUnknownBuilder.QueryInterface<IAddressBookBuilder>(); 

         if (oAppHeaderBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IApplicationHeaderBuilder\" not found");
         }
         if (oNetworkProfileBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"INetworkProfileBuilder\" not found");
         }
         if (oDeviceAppsBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IDeviceAppsBuilder\" not found");

         }
         if (oEventBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IEventsBuilder\" not found");
         }
         if (oTrendsBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"ITrendsBuilder\" not found");
         }
         if (oServicesBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IServicesBuilder\" not found");
         }
         if (oHwResourcesBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IHwResourcesBuilder\" not found");
         }
         if (oAddressBookBuilder == null)
         {
            throw new Exception("DisplaysBuilder.BuildApplication4Display() - \"IAddressBookBuilder\" not found");
         }

         IApplicationHeader oAppHeader = oAppHeaderBuilder.GetResult();
         IApplication oFXApplication = oFactory.CreateApplication(oAppHeader);

         INetworkProfile oNetworkProfile = oNetworkProfileBuilder.GetResult();
         Dictionary<string, IList<IEvent>> oEventsDictionary = oEventBuilder.GetResult();
         Dictionary<string, ITrendContainer> oTrendsDictionary = oTrendsBuilder.GetResult();
         oFXApplication.LoadProfile(oNetworkProfile);

         oFXApplication.LoadServices(oServicesBuilder.GetResult());
         oFXApplication.LoadHwResources(oHwResourcesBuilder.GetResult());
         oFXApplication.LoadAddressBook(oAddressBookBuilder.GetResult());

         IEnumerable<IDeviceApplication> oDeviceAppList = oDeviceAppsBuilder.GetDeviceApplications();
         foreach (IDeviceApplication oDeviceApp in oDeviceAppList)
         {
            oFXApplication.DeviceApplications.Add(oDeviceApp);
            if (oEventsDictionary.ContainsKey(oDeviceApp.Key) == true)
            {
               oDeviceApp.LoadEvents(oEventsDictionary[oDeviceApp.Key]);
            }
            if (oTrendsDictionary.ContainsKey(oDeviceApp.Key) == true)
            {
               oDeviceApp.LoadTrends(oTrendsDictionary[oDeviceApp.Key]);
            }
         }
         return oFXApplication;
      }
      /// <summary>
      /// Builds the application on first read and returns the same instance afterwards, so the
      /// sibling builders' results are read only once, at the first AddDisplay call.
      /// </summary>
      private IApplication FxApplication
      {
         get
         {
            if (m_oFxApp == null)
            {
               m_oFxApp = pBuildApplication4Display(this);
            }
            return m_oFxApp;
         }
      }


      #region IDisplaysBuilder Members

      /// <summary>
      /// Checking m_oDisplayApplicationFactory alone is enough, because pInitializeFactories sets
      /// all three factories together. The device application is looked up by strDevAppKey in the
      /// built application. Local mode stores the display as Locale, and any other mode stores it
      /// as Remote. A second display with the same key and mode replaces the earlier one. Example:
      /// adding a Local and then a Remote display for one key gives a single container with both
      /// set.
      /// </summary>
      public void AddDisplay(string strDevAppKey, eFXDisplayMode DisplayMode, XmlNode oXmlNodeDisplay)
      {
         if (m_oDisplayApplicationFactory == null)
         {
            pInitializeFactories();
         }
         IDeviceApplication oDevApp = FxApplication.DeviceApplications[strDevAppKey];
         IDisplayControlApplication oDisplayControlApplication = m_oDisplayProfileFactory.CreateDisplayControlApplication(FxApplication, oDevApp);

         IDisplayApplication oDisplayApplication = m_oDisplayApplicationFactory.CreateDisplayApplication(oXmlNodeDisplay, oDisplayControlApplication);
         IDisplays oDisplaysToUse = null; 
         if (m_oDictDisplays.ContainsKey(strDevAppKey) == true)
         {
            oDisplaysToUse = m_oDictDisplays[strDevAppKey];
         }
         else
         {
            oDisplaysToUse = m_oApplicationFactory.CreateDisplaysContainer();
            m_oDictDisplays.Add(strDevAppKey, oDisplaysToUse);
         }
      
         if (DisplayMode == eFXDisplayMode.Local)
         {
            oDisplaysToUse.Locale = oDisplayApplication;
         }else
         {
            oDisplaysToUse.Remote = oDisplayApplication;
         }

      }

      /// <summary>
      /// Returns the dictionary itself, so later AddDisplay calls change what the caller holds.
      /// </summary>
      public Dictionary<string, IDisplays> GetResult()
      {

         return m_oDictDisplays;
      }
      #endregion IDisplaysBuilder Members

      #endregion methods
   }
}
