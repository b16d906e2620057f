/*
 * Discovers plug-ins in the subfolders of a folder, loads each into its own application domain
 * through a RemoteLoader proxy, and keeps them in a table of at most 50 slots. rescanAllPlugIn
 * first unloads every registered domain. For each subfolder it then creates a shadow-copying
 * domain, loads the matching DLL, and either registers the result (raising newPlugInFound) or
 * unloads the domain, reporting progress and a final result. createPlugIn asks a registered
 * entry's loader for an instance. Scan errors go to a log opened at construction. DEBUG and TRACE
 * are defined so the Debug.Assert and Trace calls stay active in every build.
 */
#define DEBUG
#define TRACE
using System;
using System.Diagnostics;
using System.IO;
using JALBERIO.Common;

namespace JALBERIO.PlugIns
{
	public class AppDomainPlugInsManager : IPlugInsManager, IDisposable, ILongOperation
	{
		#region private member

		const int MAX_PLUG_INS = 50;
		const String PATH_LOG_DIR = "./log";
		/// <summary>
		/// Format arguments are filled in order from year, month, day, hour and second by
		/// _createLogFile.
		/// </summary>
		const String LOG_FILE_STR_FRM_YYMMSS_HHSS = "PlugInMan_{0}_{1}_{2}_{3}_{4}.log";

		const String STR_RESCAN_STARTED = "Plug-in rescan started";
		const String STR_PLUG_IN_FOUND_FRM_1 = "Found plug-in {0}";
		const String STR_PLUG_IN_SCAN_COMPLETED = "Plug-in scan completed";

		#endregion

		#region constructor
		public AppDomainPlugInsManager(String plugInFolder)
		{
			// The log file is opened before anything else, so a failure to create the log folder
			// or file makes the constructor throw.
			_createLogFile();
			this.plugInsFolder = plugInFolder;
			// This assembly is loaded into every plug-in domain to create the RemoteLoader, and
			// must be resolvable from the host's base directory.
			this.plugInManagedDllName = "PlugInMgr.dll";
			pOperationStatus = LongOperationResult.workable;
		}
		#endregion

		#region ILongOperation implementation

		private JALBERIO.Common.LongOperationProgressUpdate progressHandler;
		/// <summary> Event to signal progress indipendently of threads</summary>
		public event JALBERIO.Common.LongOperationProgressUpdate progress 
		{
			// Synchronized locks on the instance, so concurrent subscribe and unsubscribe calls
			// cannot lose a handler while the delegate chain is rebuilt.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				progressHandler = (JALBERIO.Common.LongOperationProgressUpdate)System.Delegate.Combine(progressHandler, value);
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				progressHandler = (JALBERIO.Common.LongOperationProgressUpdate)System.Delegate.Remove(progressHandler, value);
			}
		}
		
		/// <summary>The Current operation status: disabled, in progress, completed..</summary>
		public LongOperationResult operationStatus 
		{
			get { return pOperationStatus; }
		}

		private JALBERIO.Common.LongOperationExecutionResult resultHandler;

		/// <summary>Event to signal execution result</summary>
		public event JALBERIO.Common.LongOperationExecutionResult result 
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				resultHandler = (JALBERIO.Common.LongOperationExecutionResult)System.Delegate.Combine(resultHandler, value);
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				resultHandler = (JALBERIO.Common.LongOperationExecutionResult)System.Delegate.Remove(resultHandler, value);
			}
		}

		/// <summary>abort a running operation ( asynchronous)</summary>
		public LongOperationAbortResult abort()
		{
			// Returns a rejection regardless of state, so a running rescan cannot be interrupted
			// through this interface.
			return LongOperationAbortResult.AbortedRejected;
		}

		#endregion

		#region IPlugInsManager implementation
		private NewPlugInAvailable newPlugInFoundHandler;

		/// <summary> Event to signal new Plug-in available 
		/// it's the client responsibility to ask for NewPlugInAvailable event 
		/// before asking for at PlugInsManager.PlugInsOperations.rescanAllPlugIn() method
		/// </summary>
		public event NewPlugInAvailable newPlugInFound 
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				newPlugInFoundHandler = (NewPlugInAvailable)System.Delegate.Combine(newPlugInFoundHandler, value);
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				newPlugInFoundHandler = (NewPlugInAvailable)System.Delegate.Remove(newPlugInFoundHandler, value);
			}
		}

		private PlugInChanged plugInChangedHandler;
		/// <summary> Event to signal the changes in the plug-in status, to view changes subscribe to this event. </summary>
		public event PlugInChanged plugInChanged 
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				plugInChangedHandler = (PlugInChanged)System.Delegate.Combine(plugInChangedHandler, value);
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				plugInChangedHandler = (PlugInChanged)System.Delegate.Remove(plugInChangedHandler, value);
			}
		}
		
		/// <summary> it un-registers a plug-in from the PlugInsManager so that is not
		/// shown to the client as available plug-in and unloads its domain</summary>
		public void unloadPlugIn(JALBERIO.PlugIns.IPlugInInfo plugInManager)
		{
			throw new System.Exception("To be done");
		}

		protected void writeToLogFile(String loggedInfo)
		{
			// Only the short time is written; the date is already part of the log file name.
			_logger.WriteLine(DateTime.Now.ToShortTimeString() + ":" + loggedInfo + "\n");
			// Flushing after each entry keeps the log on disk even if the process ends before
			// Dispose closes the writer.
			_logger.Flush();
		}

		/// <summary> rescan the plugins directory and  fires a newPlugInFound event for each newPlugInFound found
		/// it's client responsibility to ask for NewPlugInAvailable event 
		/// before asking for at PlugInsManager.PlugInsOperations.rescanAllPlugIn() method
		/// </summary>
		public void rescanAllPlugIn()
		{
			pOperationStatus = LongOperationResult.IN_PROGRESS;
			fireProgress(0, STR_RESCAN_STARTED);
			// Every previously registered domain is unloaded first, so IPlugInInfo references
			// handed out before a rescan stop being usable.
			unloadAllPlugIns();
			String[] dirs = this.getPlugInsDirectories();
			// One share is reserved for the final step. With 3 folders the share is 100 / 4 = 25,
			// so progress reads 25, 50 and 75, then 100 at the end. With 7 folders integer
			// division gives 12.
			int advancePerDir = 100 / ( dirs.Length + 1 );
		
			int progress = 0;
			foreach (String plugInDir in dirs)
			{
				progress += advancePerDir;
				try
				{
					AppDomain domain = createPlugInDomain(plugInDir);
					// The loader object lives inside the new domain; only a proxy comes back, so
					// plug-in assemblies load there and not in the host domain.
					RemoteLoader loader = (RemoteLoader) domain.CreateInstanceFromAndUnwrap(plugInManagedDllName, "JALBERIO.PlugIns.RemoteLoader");
					String[] managedDlls = getPlugInDllFileName(plugInDir);
					IPlugInInfo plugInManager = null;
					// Only the first matching DLL is loaded; extra matches are merely traced.
					if(managedDlls != null && managedDlls.Length >= 1)
					{
						if(managedDlls.Length > 1)
							System.Diagnostics.Trace.WriteLine("Only one plugIn per folder found="+managedDlls.Length);
						String managedDll = managedDlls[0];
						bool loaded = loader.loadPlugInDll(managedDll);
						if(loaded)
							plugInManager = loader.plugInManager;
					}
					else
                        System.Diagnostics.Trace.WriteLine("No plug-in found in "+plugInDir);
					
					if(plugInManager != null)
					{
						// Registration stores the domain; from here on unloadAllPlugIns owns it.
						this.registerPlugIn(loader, plugInDir, domain, plugInManager);
						fireProgress(progress, String.Format(STR_PLUG_IN_FOUND_FRM_1, plugInManager.getShortDescription()));
					}
					else
					{
						// A folder without a loadable plug-in has its domain unloaded at once so
						// it does not stay resident.
						AppDomain.Unload(domain);
					}
				}
				catch (Exception e)
				{
					// The exception is caught per folder, so one bad plug-in does not stop the
					// scan of the remaining folders.
					System.Diagnostics.Debug.Assert(false,"Error on scanning plug-in dir "+plugInDir,e.Message);
					this.writeToLogFile("Error on scanning plug-in dir "+plugInDir+"\n"+e.Message+"\n"+e.StackTrace);
				}
			}
			// The result event fires before the final 100% progress message, so result handlers
			// run while the last progress update is still pending.
			pOperationStatus = LongOperationResult.workable;
			if(this.resultHandler != null)
					resultHandler(this,pOperationStatus,null);
			
			this.fireProgress(100, STR_PLUG_IN_SCAN_COMPLETED);
		}

		/// <summary>
		/// A single LongOperationProgress object is reused for every notification, so a handler
		/// that keeps it will see later values overwrite it.
		/// </summary>
		protected void fireProgress(int progr, String message)
		{
			if(progressHandler != null)
			{
				if(_progrDetails == null)
					_progrDetails = new JALBERIO.Common.LongOperationProgress();

				_progrDetails.actionDescr = message;
				_progrDetails.progress = progr;
				this.progressHandler(this, _progrDetails);
			}
		}

		protected void fireResult(LongOperationResult res,  Object resData)
		{
			if(this.resultHandler != null)
					resultHandler(this, res, resData);
		}

		/// <summary> unload all plugins domains</summary>
		public void unloadAllPlugIns()
		{
			// Slots are set to null rather than removed, so the table keeps its size and
			// registerPlugIn can reuse the freed slots.
			if(this.plugInsFound != null)
				for(int i = 0; i <  plugInsFound.Length ; ++i)
				{
					if(plugInsFound[i] != null)
					{
						this.plugInsFound[i].plugIns = null;
						// The local reference is dropped and pending finalizers are run before the
						// domain is unloaded, so objects still tied to the plug-in are collected
						// first.
						System.GC.Collect();
						System.GC.WaitForPendingFinalizers();
						AppDomain.Unload(this.plugInsFound[i].appDomain);
						plugInsFound[i].appDomain = null;
						plugInsFound[i] = null;
					}
				}
		}

		/// <summary> The plug-ins currently loaded. </summary>
		public IPlugInInfo[] availablePlugIns
		{
			// Returns null when no plug-in was ever registered, and an empty array when every slot
			// has been cleared. Entries appear in slot order with the gaps removed.
			get
			{
				IPlugInInfo[] managers = null;
				if(plugInsFound != null)
				{
					int count = 0;
					//count the plugins
					for(int i = 0; i <  plugInsFound.Length ; ++i)
					{
						if(plugInsFound[i] != null)
							count++;
					}
					managers = new IPlugInInfo[count];
					count = 0;
					//copy plugins to array
					for(int i = 0; i <  plugInsFound.Length ; ++i)
					{
						if(plugInsFound[i] != null)
						{
							managers[count] = plugInsFound[i].plugIns;
							count++;
						}
					}
				}
				return managers;
			}
		}

		public IPlugInInfo[] getPlugInsForFamily(string familyName)
		{
			throw new System.Exception("To Be done");
		}

		/// <summary>
		/// Appends to a file in the current working directory, writing wrapper, sponsor and proxy
		/// counters followed by one block per loaded plug-in.
		/// </summary>
		public void dump()
		{
			TextWriter writer = new StreamWriter("plugInManagerDump.txt", true);
			writer.WriteLine("ClientIPlugInWrapper active={0} toBeFinalize={1}",ClientIPlugInWrapper.countActive, ClientIPlugInWrapper.countToBeFinalized);
			writer.WriteLine("PlugInSponsor active={0}",PlugInSponsor.countToBeFinalized);
			writer.WriteLine("EventProxy active={0} toBeFinalized={1}", EventProxy.countActive, EventProxy.countToBeFinalized);
			writer.WriteLine("Dumping available plug-ins");
			int count=0;
			// Each access of availablePlugIns builds a fresh array, so the loop rebuilds it on
			// every check and index.
			for(int i=0;availablePlugIns != null && i<availablePlugIns.Length;++i)
			{
				if(availablePlugIns[i] != null)
				{
					writer.WriteLine("PlugIn {0} dump follows:", count);
					this.dumpPlugIn(availablePlugIns[i], writer);
					count++;
				}
			}
			writer.Close();
		}

		public IPlugInInfo[] queryForPlugIns(PlugInQuery query)
		{
			// A null query returns every loaded plug-in.
			if(query == null)
				return availablePlugIns;
			
			throw new System.Exception("Marco: query not implemented");
		}
		#endregion

		#region IDisposable interface implementation
		public void Dispose()
		{
			Dispose( true );
			GC.SuppressFinalize( this );
		}
		#endregion

		#region protected methods

		protected virtual ClientIPlugInWrapper createClientPlugInWrapper(IPlugIn plugIn)
		{
			return new ClientIPlugInWrapper(plugIn, null);
		}

		protected virtual void dumpPlugIn(IPlugInInfo plugInInfo, TextWriter writer)
		{
			writer.WriteLine("Descr={0}     version={1}", plugInInfo.getShortDescription(), plugInInfo.version);
			writer.WriteLine(" active plug-in instances={0}", plugInInfo.nActiveInstances);
			plugInInfo.dump();
		}

		/// <summary>instantiate the plugin selected in the client </summary>
		public IPlugIn createPlugIn(IPlugInInfo plugInMng)
		{
			// An IPlugInInfo that was not returned by this manager, or that belongs to a domain
			// unloaded since then, yields null.
			PlugInEntry entry = findPlugInEntry(plugInMng);
			if(entry == null)
				return null;
			IPlugIn plugIn = entry.loader.createPlugInInstance();
			// The instance must derive from MarshalByRefObject or this cast throws. A non-null
			// lifetime service means the remote object is lease-managed, so it is wrapped and
			// given a sponsor to keep the lease renewed. Otherwise the bare proxy is returned.
			if(((MarshalByRefObject)plugIn).GetLifetimeService() != null)
			{
				ClientIPlugInWrapper clientWrapper = createClientPlugInWrapper(plugIn);
				clientWrapper.setSponsor(new PlugInSponsor());
				return clientWrapper;
			}
			else
			{
				Trace.WriteLine("Warning: started a PlugIn with infinite lifetime");
				return plugIn;
			}

		}
		
		/// <summary>
		/// Matches by reference identity against the IPlugInInfo stored at registration.
		/// </summary>
		private PlugInEntry findPlugInEntry(IPlugInInfo plugInMng)
		{
			if(this.plugInsFound == null || plugInMng == null)
				return null;

			for(int i = 0; i <  plugInsFound.Length ; ++i)
			{
				if(plugInsFound[i] != null && plugInsFound[i].plugIns == plugInMng)
					return plugInsFound[i];
			}
			return null;
		}


		protected virtual void setupPlugInLifeTime(ClientIPlugInWrapper plugIn)
		{
			plugIn.setSponsor(new PlugInSponsor());

		}
		protected virtual void Dispose( bool disposing )
		{ 
			Trace.WriteLine("disposing PluInManager disposing= "+disposing);
			
			// Repeated Dispose calls, or the finalizer after an explicit Dispose, do nothing past
			// the trace line.
			if(bDisposed)
				return;
			
			// Only an explicit Dispose unloads domains and closes the log. The finalizer path
			// skips both because those managed objects may already have been finalized.
			if( disposing )
			{
				unloadAllPlugIns();
				_logger.Close();
			}
			bDisposed = true;
		}

		#endregion

		#region destructor
		~AppDomainPlugInsManager()
		{
			Dispose( false );
		}
		#endregion

		#region private methods
		private AppDomain createPlugInDomain(String plugInDir)
		{
			// Create the domain
			AppDomainSetup domainSetup = new AppDomainSetup();
			// The plug-in domain shares the host's base directory, and PrivateBinPath adds the
			// plug-in subfolder. Both the loader assembly and the plug-in's own DLLs therefore
			// resolve inside the domain.
			domainSetup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
			domainSetup.PrivateBinPath = AppDomain.CurrentDomain.BaseDirectory + ";" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, plugInDir);
			domainSetup.ApplicationName = "PlugIn"+plugInDir;
			// Shadow copying the plug-in folder loads copies of its DLLs, leaving the originals in
			// the folder unlocked while the domain runs.
			domainSetup.ShadowCopyFiles = "true";
			domainSetup.ShadowCopyDirectories = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, plugInDir);
			AppDomain domain = AppDomain.CreateDomain(plugInDir, null, domainSetup);
			return domain;
		}
		
		private String[] getPlugInsDirectories()
		{
			// Returns each immediate subfolder of the configured plug-in folder; each subfolder is
			// treated as one plug-in.
			return Directory.GetDirectories(plugInsFolder);
		}

		private String[] getPlugInDllFileName(String plugInDir)
		{
			//plugInDir= ".\plug-ins\aPlugIn"
			int lastSlash = plugInDir.LastIndexOf(Path.DirectorySeparatorChar);
			String plugInName;
			// For a path ending in "Foo" the search pattern becomes "*FooPlugIn*.dll". A path
			// without a separator uses the whole string as the name.
			if(lastSlash != -1)
			{
				plugInName = plugInDir.Substring(lastSlash+1);
			}
			else
				plugInName = plugInDir;

			return Directory.GetFiles(plugInDir, "*"+plugInName+"PlugIn*.dll" );
		}

		private void registerPlugIn(RemoteLoader loader, String plugInDir, AppDomain domain, IPlugInInfo plugInManager)
		{
			if(this.plugInsFound == null)
			{
				plugInsFound = new PlugInEntry[MAX_PLUG_INS];
			}
			// Takes the first free slot, so slots freed by unloadAllPlugIns are reused in index
			// order.
			for(int i = 0; i <  MAX_PLUG_INS ; ++i)
			{
				if(plugInsFound[i] == null)
				{
					plugInsFound[i] = new PlugInEntry();
					plugInsFound[i].loader = loader;
					plugInsFound[i].plugIns = plugInManager;
					plugInsFound[i].appDomain = domain;
					plugInsFound[i].plugInFolder = plugInDir;

					// newPlugInFound is raised only after the entry is fully stored, so a handler
					// can already find it through availablePlugIns or createPlugIn.
					if(this.newPlugInFoundHandler != null)
						newPlugInFoundHandler(plugInManager);

					return;
				}
			}
			// Reached once all MAX_PLUG_INS slots are occupied. Inside rescanAllPlugIn this is
			// caught and logged like any other folder error.
			throw new System.Exception("Marco: change array dimension or logic");
		}

		private void _createLogFile()
		{
			// The log folder is relative, so it is resolved against the process's current working
			// directory rather than the executable's folder.
			if(!Directory.Exists(AppDomainPlugInsManager.PATH_LOG_DIR))
				Directory.CreateDirectory(AppDomainPlugInsManager.PATH_LOG_DIR);
			DateTime today=DateTime.Now;
			string name = String.Format(LOG_FILE_STR_FRM_YYMMSS_HHSS,
				today.Year,today.Month,today.Day,today.Hour,today.Second );
			// Opened in append mode, so a second manager created at the same hour and second
			// writes into the same file.
			_logger = new StreamWriter(Path.Combine(AppDomainPlugInsManager.PATH_LOG_DIR, name),true);
		}
		#endregion

		protected String plugInManagedDllName;
		private LongOperationProgress _progrDetails = null;
		protected LongOperationResult pOperationStatus;
		bool bDisposed = false;
		private TextWriter _logger;
		/// <summary>
		/// Stays null until the first successful registration. After that it has MAX_PLUG_INS
		/// slots, with null marking a free slot.
		/// </summary>
		PlugInEntry[] plugInsFound = null;
		String plugInsFolder;

		/// <summary>
		/// Ties a registered plug-in to the domain, loader proxy and folder it came from, so it can
		/// later be instantiated and unloaded together.
		/// </summary>
		class PlugInEntry
		{
			public String	plugInFolder = null;
			public IPlugInInfo plugIns = null;
			public AppDomain appDomain = null;
			public RemoteLoader loader = null;
			public PlugInEntry()
			{}
		}
	}
}
