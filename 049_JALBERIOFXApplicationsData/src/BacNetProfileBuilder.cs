/*
 * Builds the BACnet protocol profile from parsed data: a profile is created for a measure system,
 * objects are added by numeric type, and property values are set on them. Synchronizing needs an
 * FX application, so one is built on first use from the header, network profile, device
 * application and event builders found through this builder's composite. The BACnet profile
 * manager, created at construction, does the creating and synchronizing. GetResult returns the
 * profile from the latest AddBACnetProfile, or null before it.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Application.Data;
using JALBERIO.FX.Common;
using JALBERIO.Utilities;
using JALBERIO.Common.Application;
using JALBERIO.Common.Services;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Network;
using JALBERIO.Common.Events;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Applications.Data
{
	public class BACnetProfileBuilder : UnknownBuilder, IBACnetProfileBuilder
	{
		#region Handle class implementation

		/// <summary>
		/// Same opaque wrapper as in the other builders.
		/// </summary>
		private class Handle<T> : IHandle<T> where T : class
		{
			private T m_oBoxedObject;

			public T BoxedObject
			{
				get { return m_oBoxedObject; }
				set { m_oBoxedObject = value; }
			}
		}

		#endregion

		private IBACnetProfileManager _bacNetProfileManager;
		private IBACnetProfile _bacNetProfile;
		private IApplication _app;
        private IKeyRetriever m_oKeyRetriever = null;

		public BACnetProfileBuilder()
		{
			this.pInitialize();
		}

		public BACnetProfileBuilder(JALBERIO.Common.Application.Data.ICompositeBuilder oCompositeBuilder) : base(oCompositeBuilder)
		{
			this.pInitialize();
		}

		private void pInitialize()
		{
			_bacNetProfileManager =  new BACnetProfileManager();
		}

		/// <summary>
		/// Builds a bare application holding just the header, network profile, device applications
		/// and their events; it throws if any of the four required builders is missing from the
		/// chain.
		/// </summary>
		private IApplication pBuildApplication4BACnet(IUnknownBuilder oUnknownBuilder)
		{
			IApplicationFactory applicationFactory = FactoryRepository.GetFactory<IApplicationFactory>();

			// Retrieve the builder for the application header
			IApplicationHeaderBuilder headerBuilder = oUnknownBuilder.QueryInterface<IApplicationHeaderBuilder>();
			if (null == headerBuilder)
			{
				throw new Exception("BACnetProfileBuilder.BuildApplication4BACnet() - \"IApplicationHeaderBuilder\" not found");
			}

			// Retrieve the builder for the profile
			INetworkProfileBuilder profileBuilder = oUnknownBuilder.QueryInterface<INetworkProfileBuilder>();
			if (null == profileBuilder)
			{
				throw new Exception("BACnetProfileBuilder.BuildApplication4BACnet() - \"INetworkProfileBuilder\" not found");
			}
            
			// Retrieve the builder for the device application
			IDeviceAppsBuilder deviceAppBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
			if (null == deviceAppBuilder)
			{
				throw new Exception("BACnetProfileBuilder.BuildApplication4BACnet() - \"IDeviceAppsBuilder\" not found");
			}

			// Retrieve the builder for the event container
			IEventsBuilder evtsBuilder = oUnknownBuilder.QueryInterface<IEventsBuilder>();
			if (null == evtsBuilder)
			{
				throw new Exception("BACnetProfileBuilder.BuildApplication4BACnet() - \"IEventsBuilder\" not found");
			}

			IApplicationHeader applicationHeader = headerBuilder.GetResult();

			INetworkProfile networkProfile = profileBuilder.GetResult();

			Dictionary<string, IList<IEvent>> events = evtsBuilder.GetResult();

			// Device applications are added to this application, and each gets its events only
			// when the events dictionary has an entry for its key.
			IApplication application = applicationFactory.CreateApplication(applicationHeader);
			application.LoadProfile(networkProfile);

			IEnumerable<IDeviceApplication> deviceApplications = deviceAppBuilder.GetDeviceApplications();
			foreach (IDeviceApplication deviceApplication in deviceApplications)
			{
				application.DeviceApplications.Add(deviceApplication);
				if (events.ContainsKey(deviceApplication.Key))
				{
					deviceApplication.LoadEvents(events[deviceApplication.Key]);
				}
			}

			return application;
		}

		/// <summary>
		/// Built once and cached, so later changes to the other builders do not reach it.
		/// </summary>
		IApplication FxApplication 
		{
			get
			{
				// The BACnet test suite sets BACnet properties before this is called,
				// so the application is built just in time
				if (null == _app)
				{
					_app = this.pBuildApplication4BACnet(this);
				}

				return _app;
			}
		}
	
		#region IBACnetProfileBuilder Members

		public void AddBACnetProfile(eMeasureSystem ms)
		{
			_bacNetProfile = this._bacNetProfileManager.Create(ms);
		}

		/// <summary>
		/// Requires AddBACnetProfile to have run first, since the profile it set is what gets
		/// synchronized.
		/// </summary>
		public void SynchronizeBACnetProfile()
		{
			IApplication app = this.FxApplication;

			//Ahora que ya tenemos la aplicacion FX y la de BACnet sincronizada podremos cargar la colección de items
			_bacNetProfileManager.BuildItemsSupplier(app);
			_bacNetProfileManager.Synchronize(_bacNetProfile, app);
		}

		public IFXBACnetObject AddBACnetObject(string id)
		{
			// The id is a decimal string of the object type number, so "8" becomes
			// (eBACnetObjectTypes)8. A non-numeric string throws FormatException, and a null
			// string converts to 0.
			int ot = Convert.ToInt32(id);
			IFXBACnetObject bacObject = _bacNetProfileManager.CreateObject((eBACnetObjectTypes)ot);
			// Uses the profile from AddBACnetProfile, so that call must come first.
			_bacNetProfile.AddObject(bacObject);

			return bacObject;
		}

        public void SetPropertyValue(FXBACnetProperty p, string value)
		{
			p.Value.Value = value;
		}

		public void SetPropertyValue(IFXSwBACnetItemProperty p, bool commandable)
		{
			p.Commandable = commandable;
		}

		/// <summary>
		/// The interface is cast to FXBACnetProperty to reach its value, so an object of another
		/// class throws InvalidCastException.
		/// </summary>
		public void SetPropertyValue(IFXBACnetDeviceProperty p, string value, bool applicationOverride)
		{
            ((FXBACnetProperty)p).Value.Value = value;
			p.ApplicationOverride = applicationOverride;
		}

        /// <summary>
        /// objType is parsed the same way as in AddBACnetObject, as a decimal number cast to the
        /// object type enum.
        /// </summary>
        public void SetPropertyValue(IFXBACnetObjectProperty p, string objId, string objType)
		{
            ((FXBACnetProperty)p).Value.Value = objId;
			p.RelatedObjType = (eBACnetObjectTypes)Convert.ToInt32(objType);
		}

		/// <summary>
		/// Replaces the whole state list instead of merging into it.
		/// </summary>
		public void SetPropertyValue(IFXBACnetStatesProperty p, List<IState> states) 
		{
			p.States.Clear();
			p.States.AddRange(states);
		}

		public IBACnetProfile GetResult()
		{
			return this._bacNetProfile;
		}

		#endregion
	}
}
