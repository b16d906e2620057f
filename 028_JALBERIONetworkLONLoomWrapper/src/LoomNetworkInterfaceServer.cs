using System;
using System.Collections;
using JALBERIO.Common;
using JALBERIO.Network.LON.LoomWrapper;
using WelviLia;
using Trace = System.Diagnostics.Trace;

namespace JALBERIO.Network.LON.NI
{
	/// <summary>
	/// The network interface side of the LOOM server: opens the project on an interface, scans,
	/// listens to service pins and keeps the list of the devices found.
	/// </summary>
	public class LoomNetworkInterfaceServer : LoomClient, ILonNetworkInterface
	{
		private NetworkDeviceFoundListener _deviceFoundListeners;
		private ServicePinReceivedListener _servicePinListeners;
		private BelraVexScan _scan;
		private ScanError _scanErrorHandler;

		public LoomNetworkInterfaceServer()
			: base(false)
		{
			BelraVexObjectsServer server = loomServer;
			server.AddDiscoveredDeviceEx += new __BelraVexObjectsServer_AddDiscoveredDeviceExEventHandler(loomServer_AddDiscoveredDeviceEx);
			server.ScanErrorOnDevice += new __BelraVexObjectsServer_ScanErrorOnDeviceEventHandler(loomServer_ScanErrorOnDevice);
			server.AdvancementEx += new __BelraVexObjectsServer_AdvancementExEventHandler(loomServer_Advancement);
		}

		protected override LoomClient clone()
		{
			throw new NotSupportedException("The network interface is not cloned");
		}

		/// <summary>
		/// mode is the database open mode: 0 always starts a new network database, 1 starts a new
		/// one when the old one can be removed, 2 attaches to the existing one.
		/// </summary>
		public bool OpenNetwork(string interfaceName, int mode)
		{
			if (mode == 1)
			{
				try { return OpenNetwork(interfaceName, null, true); }
				catch (JALBERIOLoomException ex) { Trace.WriteLine("Cannot clear the network database " + ex.Message); }
			}
			return OpenNetwork(interfaceName, null, mode == 0);
		}

		public new bool CloseNetwork()
		{
			if (_servicePinListeners != null)
				loomServer.ServicePin -= new __BelraVexObjectsServer_ServicePinEventHandler(loomServer_ServicePin);
			bool bClosed = base.CloseNetwork();
			if (_servicePinListeners != null)
				loomServer.ServicePin += new __BelraVexObjectsServer_ServicePinEventHandler(loomServer_ServicePin);
			return bClosed;
		}

		/// <summary>
		/// address is the "subnet.node" the interface uses on the network: subnet 1-255, node 1-127.
		/// </summary>
		public bool SetLogicalAddress(string address)
		{
			if (proj == null || address == null)
				return false;
			string[] parts = address.Split('.');
			int subnet, node;
			if (parts.Length != 2 || !int.TryParse(parts[0], out subnet) || !int.TryParse(parts[1], out node)
				|| subnet < 1 || subnet > 255 || node < 1 || node > 127)
				return false;
			proj.localAddress = subnet + "." + node;
			return true;
		}

		public string[] AvailableNetworkInterfaces
		{
			get
			{
				BelraVexAvailableInterfaces interfaces = (loomServer as _BelraVexObjectsServer).availableInterfaces;
				string[] names = new string[interfaces.count];
				for (int i = 0; i < names.Length; i++)
					names[i] = interfaces[i + 1];
				return names;
			}
		}

		public event NetworkDeviceFoundListener NetworkDeviceFound
		{
			add { _deviceFoundListeners += value; }
			remove { _deviceFoundListeners -= value; }
		}

		public event ServicePinReceivedListener ServicePinReceived
		{
			add
			{
				if (_servicePinListeners == null)
					loomServer.ServicePin += new __BelraVexObjectsServer_ServicePinEventHandler(loomServer_ServicePin);
				_servicePinListeners += value;
			}
			remove
			{
				_servicePinListeners -= value;
				if (_servicePinListeners == null)
					loomServer.ServicePin -= new __BelraVexObjectsServer_ServicePinEventHandler(loomServer_ServicePin);
			}
		}

		public bool RemoveDevice(INetworkDevice device)
		{
			return removeDevice(device.PhysicalAddress);
		}

		/// <summary>
		/// The explored devices first, then the discovered ones.
		/// </summary>
		public INetworkDevice[] DevicesDiscovered
		{
			get
			{
				ArrayList devs = new ArrayList();
				if (proj != null)
				{
					BelraVexDevices[] lists = new BelraVexDevices[] { (proj as _BelraVexProject).devices, (proj as _BelraVexProject).discoveredDevices };
					foreach (BelraVexDevices list in lists)
						for (int i = 1; i <= list.count; i++)
							devs.Add(new LoomNetworkDevice(list[i].neuronId));
				}
				return (INetworkDevice[])devs.ToArray(typeof(INetworkDevice));
			}
		}

		public bool ExploreDevice(INetworkDevice dev)
		{
			_progrDetails = createEmptyProgress();
			return exploreDevice(dev.PhysicalAddress);
		}

		/// <summary>
		/// Every node that answers on the interface goes to the discovered devices (NetworkDeviceFound
		/// for each new one); AbortScan stops it.
		/// </summary>
		public LongOperationResult Scan(string domain, ScanError scanErrorHandler)
		{
			Trace.WriteLine("scan domain=" + domain);
			if (proj == null)
				return LongOperationResult.FAILED;
			_scanErrorHandler = scanErrorHandler;
			_scan = (proj as _BelraVexProject).scan;
			try
			{
				bool bCompleted = _scan.Launch();
				return bCompleted ? LongOperationResult.SUCCESS : LongOperationResult.ABORTED;
			}
			catch (Exception ex)
			{
				Trace.WriteLine("scan failed " + ex.Message);
				return LongOperationResult.FAILED;
			}
			finally
			{
				_scan = null;
				_scanErrorHandler = null;
			}
		}

		public LongOperationAbortResult AbortScan()
		{
			BelraVexScan scan = _scan;
			if (scan == null)
				return LongOperationAbortResult.operationDone;
			scan.cancel = true;
			return LongOperationAbortResult.Aborted;
		}

		public bool ImportCatalog(string catalogAddOnFileName)
		{
			return ImportCatalog(catalogAddOnFileName, CatalogPath);
		}

		/// <summary>
		/// Adds the types listed in the add-on list file to the catalog in catalogPath.
		/// </summary>
		public static bool ImportCatalog(string catalogAddOnFileName, string catalogPath)
		{
			NLX.Converter.ImportCatalog(catalogAddOnFileName, catalogPath);
			return true;
		}

		public bool addDeviceByNeuronID(string neuronID)
		{
			bool bAdded = addToDiscovered(neuronID.ToLower());
			if (bAdded)
				fireDeviceFound(neuronID.ToLower());
			return bAdded;
		}

		public ILonProfile getProfile(ILonNetworkDevice dev, bool bulkMode)
		{
			return dev.profile;
		}

		#region LOOM events
		private void loomServer_AddDiscoveredDeviceEx(int projectId, int classId, int objectId, string neuronId, string programId)
		{
			fireDeviceFound(neuronId);
		}

		private void loomServer_ScanErrorOnDevice(int projectId, string neuronId, string programId, string errorString, ref bool cancel)
		{
			ScanError handler = _scanErrorHandler;
			if (handler != null)
				handler(this, neuronId, programId, errorString, ref cancel);
		}

		/// <summary>
		/// A node pressed its service pin: it joins the discovered devices when new, then the
		/// listeners hear of it.
		/// </summary>
		private void loomServer_ServicePin(int projectId, string neuronId, string programId)
		{
			if (proj == null)
				return;
			neuronId = neuronId.ToLower();
			if ((proj as _BelraVexProject).devices.get_itemByNeuronId(neuronId) == null
				&& (proj as _BelraVexProject).discoveredDevices.get_itemByNeuronId(neuronId) == null
				&& addToDiscovered(neuronId))
				fireDeviceFound(neuronId);
			ServicePinReceivedListener listeners = _servicePinListeners;
			if (listeners != null)
				listeners(this, new ServicePinEventArgs(neuronId, programId));
		}

		private void fireDeviceFound(string neuronID)
		{
			NetworkDeviceFoundListener listeners = _deviceFoundListeners;
			if (listeners != null)
				listeners(this, new LoomNetworkDevice(neuronID));
		}
		#endregion
	}
}
