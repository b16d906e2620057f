/*
 * Wraps a LoomNetworkDevice so that most device operations run as requests on an AsynchEngine
 * under this client's ID. Blocking methods enqueue a service delegate with EnqueueRequestAndWait
 * and cast the object it returns. Asynch methods enqueue the same delegates with EnqueueRequest,
 * return the request ID and pass the result to a listener. The private services at the end unpack
 * the argument array and call loomDevice. Keyed methods call _checkRights first, while key-less
 * overloads call _checkIfStandardMode and forward _exclusiveModeKey.
 */
namespace JALBERIO.Network.LON.LoomWrapper
{
	using System.Diagnostics;
	using JALBERIO.Common.AsynchEngine;
	using JALBERIO.Common;
	using JALBERIO.Network;
	using System.Windows.Forms;
	
	public class EngineBasedLoomNetworkDevice:EngineBasedLoomClient, ILonNetworkDeviceEngine
	{
		public EngineBasedLoomNetworkDevice(string name)
		: base("ND:" + name)
		{
			// Waits until _createLoomService has set _loomClient, so loomDevice is usable as soon
			// as the constructor returns.
			_createLoom();
		}

		public EngineBasedLoomNetworkDevice(AsynchEngine asynchEngine)
		: base(asynchEngine)
		{
			_createLoom();
		}

		/// <summary>
		/// Unlike most members, this reads and writes loomDevice directly on the caller's thread
		/// instead of going through the engine queue.
		/// </summary>
		public string neuronID
		{
			set
			{
				loomDevice.neuronID = value;
			}
			get
			{
				return loomDevice.neuronID;
			}
		}

		public string PhysicalAddress
		{
			get
			{
				return neuronID;
			}
		}
		
		/// <summary>
		/// Each read costs a full engine round trip through blockingGetLogicalAddress and is
		/// subject to its standard-mode check.
		/// </summary>
		public string LogicalAddress
		{
			get
			{
				return blockingGetLogicalAddress();
			}
		}
	
		/// <summary>
		/// Like neuronID, this goes straight to loomDevice without queuing.
		/// </summary>
		public string Name
		{
			set
			{
				loomDevice.Name = value;
			}
			get
			{
				return loomDevice.Name;
			}
		}

		public string ApplicationName
		{
			get
			{
				return blockingGetApplicationName();
			}
		}

		public bool AllowJumpingOnDifferentDevice
		{
			set
			{
				loomDevice.AllowJumpingOnDifferentDevice = value;
			}
		}

		/// <summary>
		/// Blocking synchronous read the profile from the physical device. Reads everithing, comparable with
		/// the old ScanForNetVars call
		/// </summary>
		/// <param name="bulkMode"></param>
		/// <returns></returns>
		public ILonProfile getProfile(bool bulkMode, int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			// _getProfileService builds a new profile object for each request, so two calls return
			// different instances.
			return (ILonProfile)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL, new GenericActionPar(_getProfileService), makeParameterList(bulkMode));
		}


		private void _createLoom()
		{
			_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_createLoomService), new object[1]);
		}

		/// <summary>
		/// Key-less overloads like this one check standard mode and then reuse the keyed overload
		/// with _exclusiveModeKey, so both checks run.
		/// </summary>
		public ILonProfile getProfile(bool bulkMode)
		{
			_checkIfStandardMode();
			return getProfile(bulkMode, _exclusiveModeKey);
		}

		public void invalidateCachedData(int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new MethodInvoker(_invalidateCachedDataService), null);
		}

		public bool blockingIsExplored()
		{
			_checkIfStandardMode();
			return blockingIsExplored(_exclusiveModeKey);
		}

		public bool blockingIsExplored(int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_isExploredService),
				makeParameterList(null));
		}

		/// <summary>
		/// There is no keyed overload here, so only the standard-mode check guards this call.
		/// </summary>
		public int blockingSetOperatingMode(LonNodeMode mode)
		{
			_checkIfStandardMode();
			return (int)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_setOperatingService),
				makeParameterList(mode));
		}

		public void invalidateCachedData()
		{
			_checkIfStandardMode();
			invalidateCachedData(_exclusiveModeKey);
		}

		public byte[] blockingReadMemory(ushort address, int length)
		{
			_checkIfStandardMode();
			// address stays typed as ushort so the unboxing cast in _readMemoryService matches; a
			// boxed int in that slot would throw InvalidCastException.
			return (byte[])_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_readMemoryService),
				makeParameterList(address, length));
		}

		public string blockingGetLogicalAddress()
		{
			_checkIfStandardMode();
			return (string)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getLogicalAddressService), null);
		}

		public string blockingGetApplicationName()
		{
			_checkIfStandardMode();
			return (string)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getApplicationNameService), null);
		}

		/// <summary>
		/// Casts the base _loomClient, which _createLoomService fills in; before that service has
		/// run, this returns null.
		/// </summary>
		public LoomNetworkDevice loomDevice
		{
			get
			{
				return (LoomNetworkDevice)this._loomClient;
			}
		}
		
		/// <summary>
		/// This method does the job and gives feedback of the progress via the event progress.
		/// If an exception is raised, the class user is responsible to do rhe rest (cancelling the operation, disconnecting, etc
		/// </summary>
		/// <returns></returns>
		//
		// metodo bloccante (usato nei test cases e usato per assessment)
		public LongOperationResult reloadProfile(int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			// Supplies no progress handler, unlike the overload below.
			return (LongOperationResult)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_asynchReloadProfile),
				makeParameterList(null));
		}

		public LongOperationResult reloadProfile(LongOperationProgressUpdate progress, int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			return (LongOperationResult)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL, new GenericActionPar(_asynchReloadProfile),
				makeParameterList(progress));
		}

		//
		// metodo bloccante (usato nei test cases e usato per assessment)
		public LongOperationResult blockingDownloadNXE(LongOperationProgressUpdate progress, string gwFirmwareFilename, int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			return (LongOperationResult)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_asynchDownloadNXE),
				makeParameterList(progress, gwFirmwareFilename));
		}

		public LonNodeStatus getNodeStatus()
		{
			_checkIfStandardMode();
			return (LonNodeStatus)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getStatusService), null);
		}

		//
		// metodo bloccante (usato nei test cases e usato per assessment)
		public LonDeviceInfo GetNodeInfo()
		{
			_checkIfStandardMode();
			return (LonDeviceInfo)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getNodeInfoService), null);
		}

		public bool reset()
		{
			_checkIfStandardMode();
			return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_resetService),
				makeParameterList(null));
		}

		public bool blockingIsReachable()
		{
			_checkIfStandardMode();
			return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_isReachableService),
				makeParameterList(null));
		}

		public bool wink()
		{
			_checkIfStandardMode();
			return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_winkService), new object[1]);
		}

		public long asynchExplore(ILongOperationObserver observer, int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			// Uses the same _asynchReloadProfile service as reloadProfile.
			// observer.progressListener becomes args[0] and observer.resultListener receives the
			// LongOperationResult, and the request ID is returned at once. observer must not be
			// null, because it is dereferenced here.
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL, new GenericActionPar(_asynchReloadProfile),
				makeParameterList(observer.progressListener, null), observer.resultListener);
		}

		public long asynchGetNodeStatus(AsynchRequestEvent result)
		{
			_checkIfStandardMode();
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getStatusService),
				null, result);
		}

		public long asynchGetNodeInfo(AsynchRequestEvent result)
		{
			_checkIfStandardMode();
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getNodeInfoService),
				null, result);
		}

		public long asynchGetLogicalAddress(AsynchRequestEvent result)
		{
			_checkIfStandardMode();
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getLogicalAddressService),
				null, result);
		}

		public long asynchGetApplicationName(AsynchRequestEvent result)
		{
			_checkIfStandardMode();
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionNoPar(_getApplicationNameService),
				null, result);
		}

		public long asynchGetProfile(AsynchRequestEvent result, bool bulkMode)
		{
			_checkIfStandardMode();
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_getProfileService),
				makeParameterList(bulkMode), result);
		}

		public long asynchDownloadNXE(ILongOperationObserver observer, string gwFirmwareFilename, int exclusiveAccessKey)
		{
			_checkRights(exclusiveAccessKey);
			return _asynchEngine.EnqueueRequest(_clientID, ENQUEUEING_MODE_ORIGINAL,
				new GenericActionPar(_asynchDownloadNXE),
				makeParameterList(observer.progressListener, gwFirmwareFilename), observer.resultListener);
		}


		//--------------
		//   SERVICES
		//--------------
		private object _createLoomService(params object[] args)
		{
			// Runs on the engine inside _createLoom, and args are ignored.
			_loomClient = new LoomNetworkDevice();
			return null;
		}

		private object _isExploredService(params object[] args)
		{
			return loomDevice.isExplored;
		}

		protected override object NOPService(params object[] args)
		{
			// args[0] must be a boxed NOPDeepth. QUEUE_ONLY does nothing beyond the engine
			// reaching this service, both device and network depths call ping, engine depth calls
			// NOP, and any other value is only traced.
			NOPDeepth deepth = (NOPDeepth)args[0];
			switch(deepth)
			{
				case NOPDeepth.QUEUE_ONLY:
					break;
				case NOPDeepth.TOUCH_DEVICE:
				case NOPDeepth.TOUCH_NETWORK:
					loomDevice.ping();
					break;
				case NOPDeepth.TOUCH_ENGINE:
					loomDevice.NOP();
					break;
				default:
					Trace.WriteLine("unexpected NOP deepth");
					break;
			}
			// metodo non bloccante
			return null;
		}

		private object _asynchDownloadNXE(params object[] args)
		{
			LongOperationProgressUpdate progress = (LongOperationProgressUpdate)args[0];
			string gwFirmwareFilename = (string)args[1];
			try
			{
				// The caller's handler is attached only for this download and removed in finally,
				// so repeated downloads do not stack handlers even if blockingDownloadNXE throws.
				loomDevice.progress += progress;
				return loomDevice.blockingDownloadNXE(gwFirmwareFilename);
			}
			finally
			{
				loomDevice.progress -= progress;
			}
		}

		private void _invalidateCachedDataService()
		{
			loomDevice.invalidateCachedData();
		}

		private object _asynchReloadProfile(params object[] args)
		{
		
			LongOperationProgressUpdate progress = null;
			// args[0] is read only when args is not null, and a null progress skips both attach
			// and detach.
			if(args != null) progress = (LongOperationProgressUpdate)args[0];
			if(progress != null)loomDevice.progress += progress;
			// The handler is detached in finally, so an exception does not leave it
			// attached.
			bool res;
			try
			{
				res = loomDevice.reloadProfile();
			}
			finally
			{
				if(progress != null)loomDevice.progress -= progress;
			}
			// true maps to SUCCESS and false to FAILED; an exception from reloadProfile is not
			// turned into FAILED but leaves the method after the finally block.
			return res ? LongOperationResult.SUCCESS : LongOperationResult.FAILED;
		}

		private object _getStatusService()
		{
			return loomDevice.getNodeStatus();
		}

		private object _getNodeInfoService()
		{
			return loomDevice.GetNodeInfo();
		}

		private object _getLogicalAddressService()
		{
			return loomDevice.LogicalAddress;
		}

        public object _getApplicationNameService()
		{
			return loomDevice.ApplicationName;
		}

		private object _getProfileService(params object[] args)
		{
			bool bulkMode = (bool)args[0];
			// bulkMode comes from args[0] and must be a boxed bool.
			return new ValueProviderBasedLonProfile(dataProvider, this.loomDevice, bulkMode);
		}

		private object _readMemoryService(params object[] args)
		{
			// metodo NON bloccante
			ushort address = (ushort)args[0];
			int length = (int)args[1];
			return loomDevice.readMemory(address, length);
		}

		private object _resetService(params object[] args)
		{
			return loomDevice.reset();
		}

		private object _isReachableService(params object[] args)
		{
			return loomDevice.isReachable;
		}

		private object _winkService(params object[] args)
		{
			// Ignores args; wink() passes a one-element array holding null.
			return loomDevice.wink();
		}


		private object _setOperatingService(params object[] args)
		{
			return loomDevice.setOperatingMode((LonNodeMode)args[0]);
		}
	}
}
