/*
 * Polling state that every pollable object carries: a settable rate, a settable counter, and a
 * value-changed event.
 */
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.Network;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //---------------------------------------------
    public interface IPollableItem
    //---------------------------------------------
    {
        //**** Polling attributes & operations
        double PollingRate { get; set; }
        /// <summary>
        /// WatchManager.SetWatchPollingRate sets this to 1 right after it changes the rate.
        /// </summary>
        int Counter { get; set; }
        event ObjectValueChangedHandler ObjectValueChangedEvent;   
    }
}
