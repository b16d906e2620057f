/*
 * Drives the application: Start shows a splash screen, loads settings, scans for plug-ins, creates
 * the network manager and builds the main form, and Stop tears these down again. Each guard flag
 * lets Start and Stop run only once. Devices are tracked as ManagedDevice records matched by
 * physical address (NID), and a record is added lazily when a plug-in is requested for a device
 * the network has discovered. launchPlugIn chooses a plug-in by program ID, explores the device
 * when none matches, and falls back to the generic plug-in. It reports progress through the stored
 * listener and checks an abort flag between steps. Service pin events record a timestamp per
 * device in a file, guarded by a lock file.
 */
using System;
using System.Collections;
using JALBERIO.Common;
using JALBERIO.Network;
using JALBERIO.Network.LON;
using JALBERIO.PlugIns;
using JALBERIO.PlugIns.LON;
using JALBERIO.PlugIns.LON.GenericPlugIn;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using System.Diagnostics;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// The engine is the collection of the network engine and the access to various JALBERIO Lon-Comm plug-ins
	/// </summary>
	public class Engine
	{
		#region private constants
		/// <summary>
		/// Start sleeps off whatever part of this minimum the startup work did not use.
		/// </summary>
		private const int MIN_MS_SHOW_SPLASH = 2000; // minimun milliseconds to show the
		private const string STR_SPLASH_LOAD_CONFIGURATION="Loading configuration...";
		private const string STR_SPLASH_INITIALIZE_PLUG_INS="Initializing plug-ins...";
		private const string STR_SPLASH_INITIALIZE_NETWORK_ENGINE="Initializing network engine...";
		private const string STR_SPLASH_CREATING_MAIN_UI="Creating main UI...";
		private const string STR_FOUND_PLUG_IN_FRM_1="Found plug-in: {0}";
		private const string STR_CONFIG_FILE_CORRUPTED="Config file corrupted!";
		private const string STR_CONFIG_FILE_CORRUPTED_DETAILS="Editing the config file is a dangerous operation.\n" +
															"Restore the original one!\n" +
															"The application may behave in a not determistic way";
		private const string STR_SWITCHING_TO_ONLINE="Switching device status to Online";
		#endregion
	
		#region internal fields
		/// <summary>
		/// Set by each launchPlugIn call and kept afterwards; both _fireLongOperationProgress and
		/// the explore callback report to it.
		/// </summary>
		private LongOperationProgressUpdate _progressListener;
		/// <summary>
		/// Created at the end of Start, so launchPlugIn must not be called before Start has run.
		/// </summary>
		internal CommGalvoZoExpressMainForm MainForm;
		
		#endregion
		#region private fields
 		/// <summary>
 		/// Null until Start runs, which is why loadConfiguration checks networkInterface before
 		/// using it.
 		/// </summary>
 		private NetworkManager	_networkInterface;
	
		/// <summary>
		/// Collection of the known managed devices
		/// </summary>
		private ArrayList			_managedDevices=new ArrayList();

		/// <summary>
		/// flag that decide if it is a reasonable point to abort the currently executed operaton
		/// </summary>
		private bool			_bAbortCurrentOperation=false;

		public ILonPlugInsManager		plugInsManager;
		private CommGalvoZoSplash		splash;
		/// <summary>
		/// This group of settings is filled by loadConfiguration; a field keeps its previous value
		/// if loading fails before reaching it.
		/// </summary>
		private int						_dbOpenMode;
		private string					_domainScan;
		private string					_dbCatalogPath;
		private bool					_dbCatalogAutoUpdate;
		private string					_hostAddress;
		private int						_unitOfMeasureIndex;
		/// <summary>
		/// Built on the first read of AvailablePlugIns and never rebuilt afterwards.
		/// </summary>
		private ILonPlugInInfo[]		_availablePlugIns=null;
		private bool					_bStarted=false;
		private bool					_bStopped=false;
		#endregion
		/// <summary>
		/// The order matters: settings come first so the catalog path exists for the plug-ins and
		/// the network manager, and the main form comes last because its constructor receives this
		/// fully set-up engine.
		/// </summary>
		public void Start()
		{
			if (_bStarted==false)
			{
				DateTime startTime=DateTime.Now;
				
				splash = new CommGalvoZoSplash();
				splash.Show();

				splash.ProgressMessage=STR_SPLASH_LOAD_CONFIGURATION;
				loadConfiguration();
				
				splash.ProgressMessage=STR_SPLASH_INITIALIZE_PLUG_INS;
				
				plugInsManager=new LonPlugInsManager(false);
				// The handler is attached before the rescan so the splash can name each plug-in as
				// it is found.
				plugInsManager.newPlugInFound += new NewPlugInAvailable(plugInsManager_newPlugInFound);
				plugInsManager.rescanAllPlugIn();
				// This is the first read of AvailablePlugIns, so the plug-in cache is filled from
				// the rescan that just ran.
				setPlugInsCatalogSettings(_dbCatalogPath, _dbCatalogAutoUpdate);

				splash.ProgressMessage=STR_SPLASH_INITIALIZE_NETWORK_ENGINE;
				_networkInterface = new NetworkManager("mainGUI");
				// loadConfiguration ran while the network manager was still null, so the catalog
				// path is handed over here.
				_networkInterface.CatalogPath = _dbCatalogPath;
				_networkInterface.ServicePinReceived+=new ServicePinReceivedListener(ServicePinReceivedHandler);

				splash.ProgressMessage=STR_SPLASH_CREATING_MAIN_UI;
				MainForm = new CommGalvoZoExpressMainForm(this);

				DateTime endTime=DateTime.Now;
				int nRemainingTime=0;
				// Example: if startup took 500 ms, the remainder is 2000 - 500 = 1500 ms of sleep;
				// at 2000 ms or more there is no sleep.
				if (startTime + TimeSpan.FromMilliseconds(MIN_MS_SHOW_SPLASH)>endTime)
					nRemainingTime=(int)((startTime + TimeSpan.FromMilliseconds(MIN_MS_SHOW_SPLASH))-endTime).TotalMilliseconds;
				if (nRemainingTime > 0)
					Thread.Sleep(nRemainingTime);

				splash.Dispose();
				splash=null;
				_bStarted=true;
			}
		}

		#region ServicePin handling
		private	void ServicePinReceivedHandler(object sender,ServicePinEventArgs args)
		{
			// One file per device, overwritten on every service pin with the current time.
			string sFile = pGetServicePinFileName(args.neuronID);
			string sLck = sFile + ".lck";

			// The .lck file is held exclusively while the timestamp is written, so writers of the
			// same file take turns; the lock file is closed but not deleted.
			FileStream fs=pBlockingLockFile(sLck);
			StreamWriter writer=File.CreateText(sFile);
			writer.WriteLine(DateTime.Now);
			writer.Flush();
			writer.Close();
			((IDisposable)writer).Dispose();
			fs.Close();
			((IDisposable)fs).Dispose();
		}
		/// <summary>
		/// Example: NID 01AB gives %AppData%\CommGalvoZoExpress\ServicePin_01AB.txt.
		/// </summary>
		private string pGetServicePinFileName(string strNeuronID)
		{
			string appDataDir = (string)Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			string exploreDevDir = System.IO.Path.Combine(appDataDir, "CommGalvoZoExpress");
			string fileName="ServicePin_" + strNeuronID + ".txt";
			return System.IO.Path.Combine(exploreDevDir,fileName);
		}
		/// <summary>
		/// Retries every 50 ms with no timeout while opening the file with FileShare.None fails
		/// with an I/O error. While another process holds the lock, this call never returns.
		/// </summary>
		private FileStream pBlockingLockFile(string strLockFile)
		{
			FileStream fs=null;
			bool bFileLocked=false;
			// The folder may not exist yet when the first service pin arrives.
			Directory.CreateDirectory(Path.GetDirectoryName(strLockFile));
			while (bFileLocked==false)
			{
				try
				{
					// FileShare.None makes the open fail while any other handle is open, and that
					// failure is the lock test.
					fs=System.IO.File.Open(strLockFile, FileMode.Create, FileAccess.Write, FileShare.None);
					bFileLocked=true;
				}
				catch (IOException)
				{
					bFileLocked=false;
					System.Threading.Thread.Sleep(50);
				}
			}
			return fs;
		}
		#endregion
		/// <summary>
		/// Plug-ins are disposed before the plug-in manager, and the network is closed before its
		/// manager is disposed.
		/// </summary>
		public void Stop()
		{
			if (_bStopped==false)
			{
				ShutdownOpenedPlugIns(true);
				((IDisposable)plugInsManager).Dispose();
				networkInterface.CloseNetwork();
				((IDisposable)networkInterface).Dispose();
				_bStopped=true;
			}
		}

		#region public methods

		#region public properties
		/// <summary>
		/// How Network and LON DB should be opened
		/// </summary>
		public int	DBOpenMode
		{
			get
			{
				return _dbOpenMode;
			}
		}
		/// <summary>
		/// Database catalog (types database) path
		/// </summary>
		public string	DBCatalogPath
		{
			get
			{
				return _dbCatalogPath;
			}
		}
		/// <summary>
		/// Target domain for host scan operations
		/// </summary>
		public string NetworkDomain
		{
			get
			{
				return _domainScan;
			}
		}
		/// <summary>
		/// target domain followed by up to 8 address bytes for sub-groups
		/// </summary>
		public string HostAddress
		{
			get
			{
				return _hostAddress;
			}
		}
		/// <summary>
		/// Counts the tracked devices that currently hold a live plug-in.
		/// </summary>
		public int	PlugInsOpenCount
		{
			get
			{
				int nCount=0;
				foreach (ManagedDevice mDev in _managedDevices)
					if (mDev.plugIn!=null)
						nCount++;
				return nCount;
			}
		}
		/// <summary>
		/// Busy means a plug-in is open and its canClose is false.
		/// </summary>
		public int	PlugInsBusyCount
		{
			get
			{
				int nCount=0;
				foreach (ManagedDevice mDev in _managedDevices)
					if (mDev.plugIn!=null)
					{
						if (mDev.plugIn.canClose==false)
							nCount++;
					}
				return nCount;
			}
		}
		/// <summary>
		/// Looks the device up by NID only; a device that is not tracked gives false.
		/// </summary>
		public bool	hasPlugInOpen(INetworkDevice dev)
		{
			ManagedDevice mDev=findManagedDeviceByNID(dev.PhysicalAddress);
			if (mDev==null)
				return false;
			else if (mDev.plugIn!=null)
				return true;
			else 
				return false;
		}
		public bool	hasPlugInBusy(INetworkDevice dev)
		{
			ManagedDevice mDev=findManagedDeviceByNID(dev.PhysicalAddress);
			if (mDev==null)
				return false;
			else if (mDev.plugIn!=null && mDev.plugIn.canClose==false)
				return true;
			else 
				return false;
		}
		/// <summary>
		/// True when no open plug-in reports canClose false, which includes the case of an empty
		/// device list.
		/// </summary>
		public bool canShutdown
		{
			get
			{
				foreach (ManagedDevice mDev in _managedDevices)
				{
					if (mDev.plugIn!=null)
					{
						if (mDev.plugIn.canClose==false) 
							return false; 
					}
				}
				return true;
			}
		}
		/// <summary>
		/// Plug-ins are disposed first, then every device is removed from the network and the list
		/// is replaced; unlike removeDevices, this does not invalidate the plug-in caches.
		/// </summary>
		public void clearHandledDevicesList()
		{
			ShutdownOpenedPlugIns(true);
			foreach (ManagedDevice mDev in _managedDevices)
			{
				mDev.plugInInfo=null;
				_networkInterface.RemoveDevice(mDev.device);
			}
			_managedDevices=new ArrayList();
		}
		/// <summary>
		/// Devices that are not tracked are ignored completely and are not removed from the
		/// network.
		/// </summary>
		public void removeDevices(INetworkDevice[] devToBeRemoved)
		{
			for (int i=0; i<devToBeRemoved.Length; i++)
			{
				ManagedDevice mDev=findManagedDeviceByNID(devToBeRemoved[i].PhysicalAddress);
				if (mDev!=null)
				{
					if (mDev.plugIn!=null)
					{
						((IDisposable)mDev.plugIn).Dispose();
						mDev.plugIn=null;
					}
					if (mDev.plugInInfo!=null)
					{
						// The cached data the plug-in info holds for this NID is invalidated
						// before the link to it is dropped.
						mDev.plugInInfo.invalidateCachedDevice(devToBeRemoved[i].PhysicalAddress);
						mDev.plugInInfo=null;
					}
					_networkInterface.RemoveDevice(mDev.device);
					_removeFromManagedCollection(mDev);
				}
			}
		}
		/// <summary>
		/// Every device record is reset and its cached data is invalidated in each available
		/// plug-in, the generic one included; the repeated resets are harmless.
		/// </summary>
		public void InvalidateAllCachedInfo()
		{
			foreach (ILonPlugInInfo pluginInfo in AvailablePlugIns)
			{
				foreach (ManagedDevice mDev in _managedDevices)
				{
					resetToDefault(mDev);
					pluginInfo.invalidateCachedDevice(mDev.device.PhysicalAddress);
				}
			}
		}
		/// <summary>
		/// Give the specific device PID, looks in the collection for a device, if found return the associated plugIn
		/// </summary>
		/// <param name="dev"></param>
		/// <returns>null if the device is not in the collection</returns>
		public ManagedDevice	hasPlugInByPID(INetworkDevice dev)
		{
			// Can add the device to the tracked list if the network has discovered it, and returns
			// null if it is neither tracked nor discovered; plugInInfo is looked up by program ID
			// only while unset and stays null when nothing matches.
			ManagedDevice mDev=_findOrAddToManagedIfPossible(dev);
			if (mDev != null && mDev.plugInInfo==null)
			{
				mDev.plugInInfo=(ILonPlugInInfo)plugInsManager.getPlugInManagerByPID(dev.ApplicationName);
			}
			return mDev;
		}
		#region launchPlugIn functions
		/// <summary>
		/// Launch the most appropriate plug-in for the specified device
		/// </summary>
		/// <param name="progressListener"></param>
		/// <param name="dev"></param>
		/// <returns></returns>
		public ManagedDevice	launchPlugIn(LongOperationProgressUpdate progressListener,INetworkDevice dev)
		{
			// The abort flag is reset so that an abort from an earlier launch does not cancel this
			// one.
			_progressListener=progressListener;
			_bAbortCurrentOperation=false;
			MainForm.ClearLongWaitingMessages();
	
			_fireLongOperationProgress(1,string.Format("Look for a plug-in for PID={0}",dev.ApplicationName));
		
			// get the local device representation
			ManagedDevice mDev=this.hasPlugInByPID(dev);
			if (mDev != null)
			{
				// No plug-in matched the program ID: the device's network profile is explored once
				// per record, and the plug-in manager is then told about the NID so a lookup by
				// NID can succeed.
				if (mDev.plugInInfo==null)
				{
					MainForm.VeryLongWaiting=true;
					_fireLongOperationProgress(2,string.Format("No suitable plug-in found for PID={0}!",dev.ApplicationName));

					if (mDev.bExplored==false)
					{
						_fireLongOperationProgress(6,string.Format("Exploring device network profile...")); 
						bool bExploreSuccessfull=this._networkInterface.ExploreDevice(mDev.device,
						new LongOperationProgressUpdate(_exploreDevice_progressUpdate));
						if (bExploreSuccessfull==false)
							_fireLongOperationProgress(20,string.Format("Failed to explore device!")); 
						else
						{
							// try to revert to Online the device if it is ForcedUnconfigured
							LonNodeStatus nStatus=( (ISynchLonNetworkDeviceEngine) this._networkInterface.workingDevice).getNodeStatus();
							if (nStatus.nodeState!=LonNodeState.Online)
							{
								_fireLongOperationProgress(3,STR_SWITCHING_TO_ONLINE); 

								((ISynchLonNetworkDeviceEngine) this._networkInterface.workingDevice).blockingSetOperatingMode(LonNodeMode.ForceOnline);
								((ISynchLonNetworkDeviceEngine) this._networkInterface.workingDevice).blockingSetOperatingMode(LonNodeMode.Normal);
							}
							_fireLongOperationProgress(20,string.Format("Device explored")); 

							plugInsManager.networkDeviceChanged(mDev.device.PhysicalAddress);
							mDev.bExplored=true;
						}
					}
				}
				else if (mDev.plugIn!=null)
				{
					if (mDev.plugIn.getMainForm().IsDisposed == false)
					{
						mDev.plugIn.getMainForm().BringToFront();
					}
					else
					{
						mDev.plugIn=(ILonPlugIn)plugInsManager.launchPlugInFor(mDev.device.ApplicationName,mDev.device.PhysicalAddress);
						mDev.plugIn.Show();
					}

					_fireLongOperationProgress(0,"Done");
					return mDev;
				}

				// Abort checks sit between the steps; a null return is reported as ABORTED by
				// _launchPlugIn.
				if (_bAbortCurrentOperation) 
					return null;

				// A launch by NID is attempted only if a PID match exists or exploration has
				// finished; otherwise the code goes straight to the generic fallback.
				if (mDev.plugInInfo!=null || mDev.bExplored==true)
				{
					MainForm.VeryLongWaiting=true;
					_fireLongOperationProgress(30,"Searching plug-in by NID....");
					mDev.plugIn=(ILonPlugIn)plugInsManager.launchPlugInFor(mDev.device.ApplicationName,mDev.device.PhysicalAddress);
				}
				
				if (mDev.plugIn==null)
				{
					if (_bAbortCurrentOperation) 
						return null;

					MainForm.VeryLongWaiting=true;
					_fireLongOperationProgress(80,"No specific plug-in found, launching the generic one...");

					// The generic plug-in is bound to the device's NID.
					PlugIn plugIn=new PlugIn(); // Generic plug-in
					plugIn.attachToNID(mDev.device.PhysicalAddress);
					mDev.plugIn=plugIn;
				}
				// An abort that arrives after a plug-in was created disposes that plug-in before
				// returning.
				if (_bAbortCurrentOperation) 
				{
					((IDisposable)mDev.plugIn).Dispose();
					mDev.plugIn=null;
					return null;
				}

				// Under the generic fallback the info comes from the plug-in itself, so the
				// description call below has a value.
				if (mDev.plugInInfo==null)
					mDev.plugInInfo=mDev.plugIn.plugInType;

				_fireLongOperationProgress(90,string.Format("Creating plug-in {0}",mDev.plugInInfo.getShortDescription()));
				mDev.plugIn.MeasurementSystemIndex=_unitOfMeasureIndex;
				// The Closed handler disposes the plug-in and clears it from the record, so the
				// next launch creates a new one.
				mDev.plugIn.Closed+=new EventHandler(plugIn_Closed);
				mDev.plugIn.lonPlugInEvent+=new EventHandler(plugIn_lonPlugInEvent);
				_fireLongOperationProgress(100,"Activating plug-in...");
				mDev.plugIn.Show();
				_fireLongOperationProgress(0,"Done");
			}
			else
			{
				// The device is neither tracked nor in the network's discovered list; mDev stays
				// null and is returned as such.
				_fireLongOperationProgress(0,string.Format("Device NID={0} not found on network!",dev.PhysicalAddress));
			}
			MainForm.VeryLongWaiting=false;
			return mDev;
		}
		/// <summary>
		/// Runs _launchPlugIn through the helper in NotifyResultAsEvent mode and always returns
		/// IN_PROGRESS; the real outcome reaches resultListener.
		/// </summary>
		public LongOperationResult asynchLaunchPlugIn(LongOperationProgressUpdate progressListener,INetworkDevice dev, LongOperationExecutionResult resultListener)
		{
			LongBlockingOperationHelper longOp=new LongBlockingOperationHelper(LongOperationExecutionMode.NotifyResultAsEvent);
			longOp.result+=resultListener;
			longOp.progress+=progressListener;

			longOp.execute(new LongOperationWithArgs(this._launchPlugIn), dev);
			return LongOperationResult.IN_PROGRESS;	// working!
		}
		public void abortCurrentAction()
		{
			// Only sets the flag; launchPlugIn stops at its next check, and a running exploration
			// is not interrupted.
			_bAbortCurrentOperation=true;
		}
		#endregion
		#endregion
		/// <summary>
		/// opArgs[0] must be the INetworkDevice; a null record maps to ABORTED, anything else to
		/// SUCCESS carrying the record.
		/// </summary>
		private LongOperationWithArgsResult _launchPlugIn(LongOperationProgressUpdate progrListener,params object[] opArgs)
		{
			LongOperationWithArgsResult result;
			ManagedDevice mDev=this.launchPlugIn(progrListener,(INetworkDevice)opArgs[0]);
			if (mDev==null) 
			{
				result.opStatus=LongOperationResult.ABORTED;
				result.opResult=null;
			}
			else
			{
				result.opStatus=LongOperationResult.SUCCESS;
				result.opResult=mDev;
			}
			return result;
		}


		/// <summary>
		/// Only forced shutdown exists: the assertion fires in debug builds when false is passed,
		/// and every plug-in is disposed whatever its canClose says.
		/// </summary>
		public void ShutdownOpenedPlugIns(bool bForceShutdown)
		{
			Debug.Assert(bForceShutdown,"gracefull shutdown not supported!");
			foreach (ManagedDevice mDev in _managedDevices)
			{
				ILonPlugIn plugIn=mDev.plugIn;
				if (plugIn!=null)
				{
					plugIn.Dispose();
					mDev.plugIn=null;
				}
			}
		}

		#endregion public methods

		#region private implementation

		/// <summary>
		/// look for a device in managed collection, if not found look network engine devices and add it if found
		/// </summary>
		/// <param name="dev"></param>
		private ManagedDevice _findOrAddToManagedIfPossible(INetworkDevice dev)
		{
			ManagedDevice mDev=_lookInManagedCollection(dev);
			if (mDev==null)
			{
				// The first discovered device whose physical address matches becomes a new record
				// with default state.
				INetworkDevice[] devs=_networkInterface.DevicesDiscovered;
				if (devs!=null)
					for (int i=0; i<devs.Length; i++)
					{
						if (devs[i].PhysicalAddress == dev.PhysicalAddress)
						{
							mDev=new ManagedDevice();
							resetToDefault(mDev);
							mDev.device=devs[i];
							_addToManagedCollection(mDev);
							break;
						}
					}
			}
			return mDev;
		}
		/// <summary>
		/// Marks the record as unexplored and without a plug-in, so the next launch starts from the
		/// PID lookup again.
		/// </summary>
		private void resetToDefault(ManagedDevice mDevInfo)
		{
			mDevInfo.bExplored=false;
			mDevInfo.plugIn=null;
			mDevInfo.plugInInfo=null;
		}
		/// <summary>
		/// Public so that it can be rerun after the settings change; the catalog values are then
		/// pushed to the network manager and the plug-ins if they exist. Any exception shows the
		/// corrupted-config box and stops loading at that point.
		/// </summary>
		public void loadConfiguration()
		{
			try
			{
				AppSetting appSetting=new AppSetting();
				// A missing key makes Retrieve return null, and Convert.ToInt32 turns null into 0,
				// so absent numeric settings read as 0.
				_dbOpenMode=Convert.ToInt32(appSetting.Retrieve("DatabaseMode"));

				// retrieve catalogPath
				_dbCatalogPath=(string)appSetting.Retrieve("CatalogPath");
				// An empty catalog path is replaced by the default one, which is saved to the user
				// file so later starts read it directly.
				if (_dbCatalogPath==null ||
					_dbCatalogPath=="")
				{	// catalog path was null or empty
					// compute it from the app startup directory
					string path=computeDefaultCatalogPath();
					appSetting.Update("CatalogPath",path,true);

					appSetting.Save();
					_dbCatalogPath=path;
				}
				// Any nonzero value turns auto-update on.
				_dbCatalogAutoUpdate=Convert.ToInt32(appSetting.Retrieve("UpdateCatalogOnDownload"))==0 ? false : true;
				if (networkInterface!=null)
					((ILonNetworkInterface)networkInterface).CatalogPath=_dbCatalogPath;
				if (plugInsManager!=null)
					setPlugInsCatalogSettings(_dbCatalogPath,_dbCatalogAutoUpdate);

				_domainScan=Convert.ToString(appSetting.Retrieve("DomainBytes"));
				// Commas are removed, so "12,34" becomes "1234"; a missing key gives an empty
				// string, because Convert.ToString(null) returns one.
				_domainScan=_domainScan.Replace(",","");
				_unitOfMeasureIndex=Convert.ToInt32(appSetting.Retrieve("UnitOfMeasure"));

				int localAddrMode=Convert.ToInt32(appSetting.Retrieve("LocalAddressMode"));
				// Mode 0 uses a fixed host address; any other mode builds subnet.node from the
				// settings, for example subnet 5 and node 12 give "5.12".
				if (localAddrMode==0)
				{
					_hostAddress="126.45";
				}
				else
				{
					_hostAddress=string.Format("{0}.{1}",appSetting.Retrieve("LocalSubnet"),appSetting.Retrieve("LocalNode"));
				}
			}
			catch (Exception)
			{
				System.Windows.Forms.MessageBox.Show(STR_CONFIG_FILE_CORRUPTED_DETAILS,
					STR_CONFIG_FILE_CORRUPTED,
					System.Windows.Forms.MessageBoxButtons.OK,
					System.Windows.Forms.MessageBoxIcon.Stop);
			}
		}
		/// <summary>
		/// The progress values used run from 0 to 100, with 0 sent alongside final messages; when
		/// no listener is set, nothing is reported.
		/// </summary>
		private void _fireLongOperationProgress(int progress,string msg)
		{
			if (_progressListener!=null)
			{
				LongOperationProgress pDetails = new LongOperationProgress();
				pDetails.progress=progress;
				pDetails.actionDescr=msg;

				_progressListener(this,pDetails);
			}
		}
		/// <summary>
		/// Retrieve from the collection of plug-ins manager a complete managed device
		/// </summary>
		/// <param name="neuronID"></param>
		/// <returns></returns>
		public ManagedDevice findManagedDeviceByNID(string neuronID)
		{
			if (_managedDevices!=null)
			{
				// A linear search that returns the first record whose NID matches.
				foreach (ManagedDevice mDev in _managedDevices)
				{
					if (mDev.device.PhysicalAddress == neuronID)
						return mDev;
				}
			}
			return null;
		}
		private void _addToManagedCollection(ManagedDevice mDevInfo)
		{
			_managedDevices.Add(mDevInfo);
		}
		private void _removeFromManagedCollection(ManagedDevice mDevInfo)
		{
			_managedDevices.Remove(mDevInfo);
		}
		private ManagedDevice _lookInManagedCollection(INetworkDevice dev)
		{
			if (_managedDevices!=null)
			{
				foreach (ManagedDevice mDev in _managedDevices)
				{
					if (mDev.device.PhysicalAddress == dev.PhysicalAddress)
						return mDev;
				}
			}
			return null;
		}
		private ManagedDevice _findManagedDeviceOwner(ILonPlugIn plugIn)
		{
			if (_managedDevices!=null)
			{
				foreach (ManagedDevice mDev in _managedDevices)
				{
					// Matches by reference to the plug-in object itself.
					if (mDev.plugIn == plugIn)
						return mDev;
				}
			}
			return null;
		}
		#region eventHandler	

		#region explore device callbacks
		/// <summary>
		/// Forwards the explore progress with actionInfo 2 and a fixed description; the return
		/// value is always 0.
		/// </summary>
		private int _exploreDevice_progressUpdate(object sender,LongOperationProgressEventArgs progressDetails)
		{
			if (_progressListener!=null)
			{
				LongOperationProgress details = new LongOperationProgress();
				details.actionInfo=2;
				details.progress=progressDetails.progress;
				details.actionDescr="Exploring device progress";

				_progressListener(this,details);
			}
			return 0;
		}
		#endregion
		#region  plugIn event handler
		private void plugIn_Closed(object sender, EventArgs e)
		{
			// The sender is expected to be the plug-in that closed; clearing it makes
			// hasPlugInOpen false for its device.
			ManagedDevice mDev=_findManagedDeviceOwner((ILonPlugIn)sender);
			if (mDev!=null)
			{
				((IDisposable)mDev.plugIn).Dispose();
				mDev.plugIn=null;
			}
			else
			{
				System.Diagnostics.Debug.Assert(false,"device not found");
			}
		}
		private void plugIn_lonPlugInEvent(object sender, EventArgs e)
		{
			
		}
		#endregion
		#endregion
		/// <summary>
		/// compute the default catalog path from the location of the executable
		/// </summary>
		/// <returns></returns>
		private string computeDefaultCatalogPath()
		{
			// Example: a startup path of C:\App\bin gives C:\App\bin\..\LON\types, which resolves
			// to C:\App\LON\types.
			string path=Path.Combine(Application.StartupPath,@"..\LON\types");
			return path;
		}
		#region public properties
		public ILonNetworkInterfaceEngineEx networkInterface
		{
			get
			{
				return _networkInterface;
			}
		}
	
		/// <summary>
		/// Example: with three plug-ins from the manager the array has four slots, indexes 0-2 from
		/// the manager and 3 for the generic info; entries that are not ILonPlugInInfo become null.
		/// </summary>
		public ILonPlugInInfo[] AvailablePlugIns
		{
			get
			{
				if (_availablePlugIns==null)
				{
					IPlugInInfo[] tmp=plugInsManager.availablePlugIns;
					if (tmp==null)
						_availablePlugIns=new ILonPlugInInfo[1];	// no plugin but the generic 
					else
					{
						_availablePlugIns=new ILonPlugInInfo[1+tmp.Length];
						for (int i=0; i<tmp.Length;i++)
						{
							ILonPlugInInfo info=tmp[i] as ILonPlugInInfo;
							_availablePlugIns[i]=info;
						}
					}
					_availablePlugIns[_availablePlugIns.Length-1]=new PlugInInfo(); // add the generic plug-in
				}
				return _availablePlugIns;
			}
		}
		private void setPlugInsCatalogSettings(string catalogPath, bool bUpdateCatalogOnDownload)
		{
			ILonPlugInInfo[] availableInfo=AvailablePlugIns;
			if (availableInfo != null)
			{
				for (int i=0; i<availableInfo.Length; i++)
				{
					availableInfo[i].CatalogPath=catalogPath;
					// Auto-update is set only on plug-ins that support it, while every plug-in
					// receives the path.
					if (availableInfo[i].AutoUpdateCatalogSupported)
						availableInfo[i].AutoUpdateCatalog=bUpdateCatalogOnDownload;
				}
			}
		}
		private void plugInsManager_newPlugInFound(IPlugInInfo plugInDescr)
		{
			// Used while Start rescans, when splash still refers to the open splash screen.
			splash.ProgressMessage=string.Format(STR_FOUND_PLUG_IN_FRM_1,plugInDescr.getShortDescription());
		}
		#endregion
		#endregion
  }
}
