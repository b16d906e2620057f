using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.Watch
{
    /// <summary>
    /// Keeps the set of watched objects and polls their values. Watches are added singly or as a
    /// list, and removed singly or per controller. The polling rate is set per object as a double.
    /// DisableWatchPolling turns polling off for one object only, while StartWatchPolling and
    /// StopWatchPolling take no object and act on the whole set. isUnderWatch reports whether an
    /// object is in that set.
    /// </summary>
    public interface IWatchManager
    {
        /// <summary>
        /// Determines whether [is under watch] [the specified object].
        /// </summary> 
        /// <param name="obj">The object.</param>
        /// <returns>
        /// 	<c>true</c> if [is under watch] [the specified object]; otherwise, <c>false</c>.
        /// </returns>
        bool isUnderWatch(ICommProObject obj);

        /// <summary>
        /// Adds the watch.
        /// </summary>
        /// <param name="Object">The object.</param>
        void AddWatch(ICommProObject Object);

        /// <summary>
        /// Adds the watches.
        /// </summary>
        /// <param name="Objects">The objects.</param>
        void AddWatch(List<ICommProObject> Objects);

        /// <summary>
        /// Removes the watch.
        /// </summary>
        /// <param name="Object">The object.</param>
        void RemoveWatch(ICommProObject Object);

        /// <summary>
        /// Removes the watch by controller.
        /// </summary>
        /// <param name="Controller">The controller.</param>
        void RemoveWatchByController(IController Controller);

        /// <summary>
        /// Removes the watch by controller.
        /// </summary>
        /// <param name="Controller">The controller.</param>
        void RemoveWatchesBelongingToController(IController Controller);

        /// <summary>
        /// Watcheds the objects list.
        /// </summary>
        /// <returns>the list of watched objects </returns>
        VisitableList<ICommProObject> WatchedObjectsList();

        /// <summary>
        /// Sets the watch polling rate.
        /// </summary>
        /// <param name="Object">The object.</param>
        /// <param name="PollingRate">The polling rate.</param>
        void SetWatchPollingRate(ICommProObject Object, double PollingRate);

        /// <summary>
        /// Disables the watch polling.
        /// </summary>
        /// <param name="Object">The object.</param>
        void DisableWatchPolling(ICommProObject Object);

        /// <summary>
        /// Starts the watch polling.
        /// </summary>
        void StartWatchPolling();

        /// <summary>
        /// Stops the watch polling.
        /// </summary>
        void StopWatchPolling();
    }
}
