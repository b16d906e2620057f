/*
 * Contract for network-level work. It scans a MAC address range for devices: all devices, masters
 * only, or slaves reached through direct address parameters. It also identifies or pings a single
 * device and keeps the list of found controllers along with the current selection. Outcomes arrive
 * through the scan-completed, selection, removal and status events, and the scans report progress
 * through the callback they receive.
 */
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.Services;


namespace JALBERIO.FXCommProBacNet.Engine.Network
{
    //------------------------------------------------------------------
    public interface INetworkManager
    //------------------------------------------------------------------
    {
        //************************* Controller Operations
        event ScanCompletedHandler ScanCompletedEvent;
        event SelectedControllerHandler SelectedControllerEvent;
        event RemoveControllerHandler RemoveControllerEvent;
        event ControllerStatusHandler ControllerStatusEvent;
        //***********************
        //************************* NETWORK OPERATIONS
        //*************
        bool ScanNetwork(int macBegin, int macEnd, OperationServiceProgressCallBack pCallBack);
        bool ScanNetworkForMaster(int macBegin, int macEnd, OperationServiceProgressCallBack pCallBack);
        /// <summary>
        /// Only the slave scan takes IDirectAddressParameter, the same type that ISlaveController
        /// exposes as DirectAddressPars.
        /// </summary>
        bool ScanNetworkForSlave(int macBegin, int macEnd, IDirectAddressParameter directAddressPars, OperationServiceProgressCallBack pCallBack);
        bool IdentifyDevice(int macDevice);
        bool PingDevice(IController c);
        //*************
        void RemoveController(IController c);
        /// <summary>
        /// Takes a list, alongside the single-controller and remove-all versions. SelectControllers
        /// follows the same pattern.
        /// </summary>
        void RemoveControllers(List<IController> controllerList);
        void RemoveAllControllers();
        //*************
        void SelectController(IController c);
        void SelectControllers(List<IController> controllerList);
        IController CurrentController();
        INetworkParameters NetworkParams { get; }
        //*******************************
        IEnumerable<IController> ControllerList();
        /// <summary>
        /// Aborts a network request; IEngineManager offers AbortCurrentService for services.
        /// </summary>
        void AbortCurrentRequest();
    }

}
