/*
 * Top-level contract of the engine. It covers initialization from a driver assembly path and a
 * debug path, saving and loading a session as XML, launching the plug-in, and accessors for the
 * network, connection, object, services, watch and device-database managers. It also aborts the
 * current service, reports network occupancy and frees resources.
 */
using System;
using System.Xml;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine.Object;
using JALBERIO.FXCommProBacNet.Engine.FxVMA;
using JALBERIO.FXCommProBacNet.Engine.Watch;
using JALBERIO.FXCommProBacNet.Engine.Core;

namespace JALBERIO.FXCommProBacNet.Engine
{
    //------------------------------------------
    public interface IEngineManager
    //------------------------------------------
    {
        //Notification event
        event EventHandler<SerializeEventArgs> SerializeSessionEvent;

        /// <summary>
        /// Init and IsInizialize both return bool, so a caller can check the engine's state before
        /// it uses the managers.
        /// </summary>
        bool Init(string driverAssemblyPath, string debugSnvtsPath);
        bool IsInizialize();
        bool SaveSession(XmlWriter xmlWriter);
        /// <summary>
        /// Unlike SaveSession, loading reports progress through the callback.
        /// </summary>
        bool LoadSession(XmlReader xmlReader, OperationServiceProgressCallBack pCallBack);
        void LaunchFxVMAPlugIn();

        //Operation managers accessors
        INetworkManager NetworkManager { get; }
        IConnectionManager ConnectionManager { get; }
        IObjectManager ObjectManager { get; }
        IServicesManager ServicesManager { get; }
        IWatchManager WatchManager { get; }
        IDeviceInfosDBManager DeviceDBManager { get; }

        /// <summary>
        /// This aborts a service; INetworkManager has its own AbortCurrentRequest.
        /// </summary>
        void AbortCurrentService();
        int NetworkOccupancy();
        void FreeResource();
    }
}
