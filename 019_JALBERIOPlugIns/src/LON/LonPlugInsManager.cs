/*
 * Event data types for LON plug-ins, and the manager that picks a LON descriptor for a device.
 * Most lookups start from queryForPlugIns(null) and cast each result to ILonPlugInInfo, so a
 * descriptor of any other type throws. A program ID match is tried first, then a Neuron ID search.
 * The chosen descriptor launches the plug-in, which is wrapped in a ClientILonPlugInWrapper and
 * passed to setupPlugInLifeTime.
 */
using System;
using JALBERIO.Common;
using System.IO;
using System.Reflection;


namespace JALBERIO.PlugIns.LON
{
    /// <summary>
    /// Serializable event data holding a progress value and its description text.
    /// </summary>
    [Serializable]
    public class LonPlugInProgressEventArgs : EventArgs
    {
        public string description;
        public float progress;

        public LonPlugInProgressEventArgs(float progress, String descr)
        {
            this.description = descr;
            this.progress = progress;
        }
    }
    /// <summary>
    /// Serializable event data naming the sending device, a status and an integer detail; device is
    /// excluded from serialization and is left null by the constructor.
    /// </summary>
    [Serializable]
    public class LonPlugInEventArgs : EventArgs
    {
        public string senderNeuronId;
        public LonPlugInOperationStatus action;
        public int details;
        /// <summary>
        /// The device the event is about, when the plug-in hands it over (explore events).
        /// </summary>
        [NonSerialized]
        public JALBERIO.Network.LON.ILonNetworkDeviceEngine device;

        public LonPlugInEventArgs(string senderNeuronId, LonPlugInOperationStatus action, int details)
        {
            this.senderNeuronId = senderNeuronId;
            this.action = action;
            this.details = details;
        }
    }
    public class LonPlugInsManager : AppDomainPlugInsManager, ILonPlugInsManager
    {
        private const String STR_SEARCH_PLUG_IN_BY_NID_STARTED = "Searching a plug-in by NID";
        private const String STR_VERIFY_PLUG_IN_FRM_0 = "Verifying if the plug-in {0} is suitable";
        private const String STR_VERIFY_PLUG_OK_IN_FRM_0 = "Plug-in {0} suitable for this device";
        private const String STR_VERIFY_PLUG_NOT_OK_IN_FRM_0 = "Plug-in {0} not suitable for this device";
        private const String STR_SEARCH_PLUG_IN_BY_NID_FOUND = "Plug-in found";
        private const String STR_SEARCH_PLUG_IN_BY_NID_NOTFOUND = "Plug-in not found";

        /// <summary>
        /// The base is given the relative folder .\\plug-ins; when scanNow is false, the first
        /// rescanAllPlugIn call is left to the caller.
        /// </summary>
        public LonPlugInsManager(Boolean scanNow)
            : base(".\\plug-ins")
        {
            // Stores this assembly's file name, taken from its CodeBase URI, in the base field
            // plugInManagedDllName.
            string codebase = Assembly.GetExecutingAssembly().CodeBase;
            plugInManagedDllName = Path.GetFileName(codebase);
            if (scanNow)
                rescanAllPlugIn();
        }

        /// <summary>
        /// Returns true as soon as one descriptor's canHandlePID accepts the program ID; false when
        /// none does or the query returns null.
        /// </summary>
        public Boolean searchByPID(string programID)
        {
            IPlugInInfo[] managers = queryForLonPlugIns();
            if (managers != null)
            {
                for (int i = 0; i < managers.Length; i++)
                {
                    ILonPlugInInfo lonInfo = (ILonPlugInInfo)managers[i];
                    if (lonInfo.canHandlePID(programID))
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Each descriptor is told to invalidate its cached entry for this Neuron ID before the
        /// search runs again; both kinds of result are discarded.
        /// </summary>
        public void networkDeviceChanged(string neuronID)
        {
            IPlugInInfo[] managers = queryForLonPlugIns();
            if (managers != null)
            {
                for (int i = 0; i < managers.Length; i++)
                {
                    ILonPlugInInfo lonInfo = (ILonPlugInInfo)managers[i];
                    lonInfo.invalidateCachedDevice(neuronID);
                }
            }
            searchByNID(neuronID);
        }

        /// <summary>
        /// Runs the full progress-reporting search, with scanning allowed, and keeps only whether a
        /// descriptor was found.
        /// </summary>
        public Boolean searchByNID(string neuronID)
        {
            return getPlugInManagerByNID(neuronID) != null;
        }

        private IPlugInInfo[] queryForLonPlugIns()
        {
            return queryForPlugIns(null);
        }

        /// <summary>
        /// Asks each descriptor that supports it to find the device, allowing a scan, and returns
        /// the first that succeeds, or null. The status ends as SUCCESS either way; only the last
        /// progress message and the return value tell found from not found.
        /// </summary>
        public IPlugInInfo getPlugInManagerByNID(string neuronID)
        {
            pOperationStatus = LongOperationResult.IN_PROGRESS;
            fireProgress(0, STR_SEARCH_PLUG_IN_BY_NID_STARTED);
            ILonPlugInInfo lonInfo = null;
            IPlugInInfo[] managers = queryForLonPlugIns();
            if (managers != null)
            {
                int fraction = 0;
                // The +1 avoids dividing by zero and leaves room for the final 100. With 3
                // descriptors, step is 25, so the checks report 0/25, 25/50 and 50/75, then 100.
                int step = 100 / (managers.Length + 1);
                for (int i = 0; i < managers.Length; i++)
                {
                    lonInfo = (ILonPlugInInfo)managers[i];
                    fireProgress(fraction, String.Format(STR_VERIFY_PLUG_IN_FRM_0, lonInfo.getShortDescription()));
                    fraction += step;
                    // searchByNID runs only when canSearchByNID is true; the true argument lets it
                    // scan.
                    if (lonInfo.canSearchByNID && lonInfo.searchByNID(neuronID, true))
                    {
                        fireProgress(fraction, String.Format(STR_VERIFY_PLUG_OK_IN_FRM_0, lonInfo.getShortDescription()));
                        break;
                    }
                    else
                    {
                        fireProgress(fraction, String.Format(STR_VERIFY_PLUG_NOT_OK_IN_FRM_0, lonInfo.getShortDescription()));
                        // lonInfo doubles as the loop variable, so it is cleared here; otherwise a
                        // failed last candidate would be returned.
                        lonInfo = null;
                    }
                }

            }
            pOperationStatus = LongOperationResult.SUCCESS;
            fireResult(pOperationStatus, null);
            if (lonInfo != null)
                fireProgress(100, STR_SEARCH_PLUG_IN_BY_NID_FOUND);
            else
                fireProgress(100, STR_SEARCH_PLUG_IN_BY_NID_NOTFOUND);

            return lonInfo;
        }

        /// <summary>
        /// Same scan as searchByPID, but returns the first descriptor that accepts the program ID,
        /// or null.
        /// </summary>
        public IPlugInInfo getPlugInManagerByPID(string programID)
        {
            IPlugInInfo[] managers = queryForLonPlugIns();
            if (managers != null)
            {
                for (int i = 0; i < managers.Length; i++)
                {
                    ILonPlugInInfo lonInfo = (ILonPlugInInfo)managers[i];
                    if (lonInfo.canHandlePID(programID))
                        return lonInfo;
                }
            }
            return null;
        }

        /// <summary>
        /// Launches by Neuron ID only if manager is the very object held among the current
        /// descriptors; an equal but distinct object does not count. Returns null when there is no
        /// match, or when launchByNID returns null.
        /// </summary>
        public ILonPlugIn forcePlugInLaunchOnNID(IPlugInInfo manager, string neuronID)
        {
            ClientIPlugInWrapper client = null;
            IPlugInInfo[] managers = queryForLonPlugIns();
            for (int i = 0; i < managers.Length; i++)
                if (object.ReferenceEquals(manager, managers[i]))
                {
                    ILonPlugIn plugIn = ((ILonPlugInInfo)manager).launchByNID(neuronID);
                    if (plugIn != null)
                    {
                        client = createClientPlugInWrapper(plugIn);
                        setupPlugInLifeTime(client);
                    }
                    // The override below returns a ClientILonPlugInWrapper, so this cast holds; a
                    // null client casts to null.
                    return (ClientILonPlugInWrapper)client;
                }

            return null;
        }
        /// <summary>
        /// Picks the first descriptor accepting programID, a step skipped when programID is null.
        /// Failing that, it picks the first descriptor that finds the Neuron ID without scanning.
        /// Returns null when nothing is picked or the launch returns null.
        /// </summary>
        public ILonPlugIn launchPlugInFor(string programID, string neuronID)
        {
            IPlugInInfo[] managers = queryForLonPlugIns();
            ILonPlugInInfo lonIndoSelected = null;
            bool pidFounded = false;
            //TRY TO FIND A MANAGER WITH A KNOWN PID
            if (managers != null)
            {
                //SEARCH FOR PID
                if (programID != null)
                {
                    for (int i = 0; i < managers.Length && lonIndoSelected == null; i++)
                    {
                        ILonPlugInInfo lonInfo = (ILonPlugInInfo)managers[i];
                        if (lonInfo.canHandlePID(programID))
                        {
                            lonIndoSelected = lonInfo;
                            pidFounded = true;
                        }
                    }
                }
                //IF NOT FOUND A KNOWN MANAGER, SEARCH A MANAGER BYNID. 
                for (int i = 0; i < managers.Length && lonIndoSelected == null; i++)
                {
                    ILonPlugInInfo lonInfo = (ILonPlugInInfo)managers[i];
                    // Passes false, unlike getPlugInManagerByNID, so no scan is requested and no
                    // progress is reported.
                    if (lonInfo.canSearchByNID && lonInfo.searchByNID(neuronID, false))
                    {
                        lonIndoSelected = lonInfo;
                    }
                }
            }
            if (lonIndoSelected != null)
            {
                ClientIPlugInWrapper client = null;
                ILonPlugIn plugIn = null;
                // pidFounded records which loop made the pick, because only a program ID match
                // launches through launchByPID.
                if (pidFounded)
                    plugIn = lonIndoSelected.launchByPID(neuronID, programID);
                else
                    plugIn = lonIndoSelected.launchByNID(neuronID);
                if (plugIn != null)
                {
                    client = createClientPlugInWrapper(plugIn);
                    setupPlugInLifeTime(client);
                }
                return (ClientILonPlugInWrapper)client;

            }
            else
                return null;
        }

        /// <summary>
        /// Wraps only ILonPlugIn instances, with a null sponsor; any other plug-in throws.
        /// </summary>
        protected override ClientIPlugInWrapper createClientPlugInWrapper(IPlugIn plugIn)
        {
            if (plugIn is ILonPlugIn)
                return new ClientILonPlugInWrapper((ILonPlugIn)plugIn, null);
            else
                throw new Exception("The plugIn received is not a ILonPlugIn");
        }

    }
}
