/*
 * Keeps the set of watched objects and passes each change on to a PollingManager. The manager
 * keeps its own list, which isUnderWatch and the removal methods use, while WatchedObjectsList
 * answers from the polling manager; the two lists agree only as long as every change goes through
 * these methods. Changes of polling rate act on the object itself and touch neither list.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Watch
{
    //--------------------------------------------------------
    internal class WatchManager : IWatchManager
    //--------------------------------------------------------
    {
        #region Constructors
        //--------------------------------------------------------
        public WatchManager(PollingManager m)
        //--------------------------------------------------------
        {
            _pollingManager = m;
            // Starts empty, so nothing is watched until AddWatch is called.
            _watchList = new List<ICommProObject>();
        }
        #endregion
        #region IWatchManager Members
        //--------------------------------------------------------
        public bool isUnderWatch(ICommProObject obj)
        //--------------------------------------------------------
        {
            bool ret = false;
            // List.Contains uses the object's Equals, which compares references unless the
            // object's type overrides it.
            if (_watchList.Contains(obj))
                ret = true;
            return ret;
        }
        
        //--------------------------------------------------------
        public void AddWatch(ICommProObject obj)
        //--------------------------------------------------------
        {
            // There is no duplicate check. Adding the same object twice keeps two entries, and
            // RemoveWatch's List.Remove drops only the first of them.
            _watchList.Add(obj);
            _pollingManager.AddObject(obj);
        }
        //--------------------------------------------------------
        public void AddWatch(List<ICommProObject> Objects)
        //--------------------------------------------------------
        {
            throw new NotImplementedException("AddWatch");
        }
        //--------------------------------------------------------
        public void RemoveWatch(ICommProObject Object)
        //--------------------------------------------------------
        {
            // Polling is stopped around the removal and started again afterwards, so it is running
            // after this call even if it was stopped before.
            _pollingManager.StopPolling();
            _watchList.Remove(Object);
            _pollingManager.RemoveObject(Object);
            _pollingManager.StartPolling();
        }
        //--------------------------------------------------------
        public void RemoveWatchByController(IController Controller)
        //--------------------------------------------------------
        {
            // Matches by Owner.DeviceId, not by reference, so every watched object needs a
            // non-null Owner. The polling manager then drops the controller as a whole.
            _watchList.RemoveAll(o => o.Owner.DeviceId == Controller.DeviceId);
            _pollingManager.RemoveController(Controller);
        }
        //--------------------------------------------------------
        public void RemoveWatchesBelongingToController(IController Controller)
        //--------------------------------------------------------
        {
            // Removes the same entries as RemoveWatchByController; only the polling manager call
            // differs, RemovePolledObjectByController instead of RemoveController.
            _watchList.RemoveAll(o => o.Owner.DeviceId == Controller.DeviceId);
            _pollingManager.RemovePolledObjectByController(Controller);
        }
        //--------------------------------------------------------
        public JALBERIO.Utilities.Collections.Generics.VisitableList<ICommProObject> WatchedObjectsList()
        //--------------------------------------------------------
        {
            // Answers from the polling manager, not from _watchList.
            return _pollingManager.WatchedObjectsList();
        }
        //--------------------------------------------------------
        public void SetWatchPollingRate(ICommProObject Object, double PollingRate)
        //--------------------------------------------------------
        {
            // Only the object changes; neither the watch list nor the polling manager is called.
            Object.PollingRate = PollingRate;
            //The polling manager will immediatly execute the polling request
            Object.Counter = 1;
        }
        //--------------------------------------------------------
        public void DisableWatchPolling(ICommProObject Object)
        //--------------------------------------------------------
        {
            // The object stays in both lists and only its PollingRate is overwritten with a fixed
            // value. SetWatchPollingRate is the way to give it a rate again.
            Object.PollingRate = 101000;
        }
        //--------------------------------------------------------
        public void StartWatchPolling()
        //--------------------------------------------------------
        {
            // Calls StartObjectsPolling, while RemoveWatch uses StartPolling.
            _pollingManager.StartObjectsPolling();
        }
        //--------------------------------------------------------
        public void StopWatchPolling()
        //--------------------------------------------------------
        {
            // Calls StopObjectsPolling, while RemoveWatch uses StopPolling.
            _pollingManager.StopObjectsPolling();
        }
        #endregion

        #region Private objects
        /// <summary>
        /// Set once in the constructor. Every add, remove, list and start or stop call goes through
        /// it.
        /// </summary>
        private PollingManager _pollingManager;
        /// <summary>
        /// Local record of watched objects, used only by isUnderWatch and the removal methods.
        /// </summary>
        private List<ICommProObject> _watchList;
        #endregion
    }
}
