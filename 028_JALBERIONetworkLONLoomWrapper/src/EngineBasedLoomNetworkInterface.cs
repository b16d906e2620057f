/*
 * Exposes a LON network interface whose work is done by a LoomNetworkInterfaceServer held as
 * _loomClient and created on the engine. Each constructor creates that server through the engine
 * before returning, so it exists before any other member runs. Most public members check standard
 * mode, pack their arguments with makeParameterList and enqueue a private service. Blocking forms
 * wait and cast or unbox the result, while asynch forms return a request ID and report through an
 * AsynchRequestEvent. Event subscriptions are relayed through the engine with a subscribe flag,
 * and the services reach the server through the loomInterface cast.
 */
using System;
using static NLX.Converter; // FieldType
using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;
using JALBERIO.Network;
using JALBERIO.Network.LON.NI;
using JALBERIO.Network.LON.LoomWrapper;
using Trace = System.Diagnostics.Trace;

namespace JALBERIO.Network.LON.LoomWrapper
{
    /// <summary>
    /// Every member that calls _checkIfStandardMode follows the base class's exclusive-mode rules.
    /// </summary>
    public class EngineBasedLoomNetworkInterface :
        EngineBasedLoomClient,
        ILonNetworkInterfaceEngine,
        IAsynchLonNetworkInterface
    {
        //----------------------------------------------------------------------
        public EngineBasedLoomNetworkInterface(string name)
        : base("NI:"+name)
        {
            // Runs after the base constructor has created and started the owned engine, so the
            // creation request can be served at once.
            _createLoom();
        }

        //----------------------------------------------------------------------
        public EngineBasedLoomNetworkInterface(AsynchEngine asynchEngine)
        : base(asynchEngine)
        {
            // Performs the same creation on a shared engine, with the request tagged by this
            // instance's own client ID.
            _createLoom();
        }

        //----------------------------------------------------------------------
        private void _createLoom()
        {
            // Runs _createLoomService on the engine thread and waits; makeParameterList(null)
            // gives a list whose only entry is null, which the service never reads.
            _asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                new GenericActionPar(_createLoomService), makeParameterList(null));
        }

        //----------------------------------------------------------------------
        public bool OpenNetwork(string interfaceName, int mode)
        {
            _checkIfStandardMode();
            // The service returns the server's bool boxed as object, and the cast unboxes it.
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_openNetworkService), makeParameterList(interfaceName, mode));
        }

        //----------------------------------------------------------------------
        public bool RemoveDevice(JALBERIO.Network.INetworkDevice dev)
        {
            _checkIfStandardMode();
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_removeDeviceService), makeParameterList(dev));
        }

        //----------------------------------------------------------------------
        public bool CloseNetwork()
        {
            _checkIfStandardMode();
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_closeNetworkService), makeParameterList(null));
        }

        //----------------------------------------------------------------------
        public bool SetLogicalAddress(string address)
        {
            _checkIfStandardMode();
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_setLogicalAddressService), makeParameterList(address));
        }

        //----------------------------------------------------------------------
        public string[] AvailableNetworkInterfaces
        {
            get
            {
                _checkIfStandardMode();
                // Even reading this property blocks on the engine and throws in exclusive mode,
                // like the methods.
                return (string[])_asynchEngine.EnqueueRequestAndWait(_clientID, 0, 
                        new GenericActionPar(_asynchGetAvailableNetworkInterfaces), makeParameterList(null));
            }
        }

        //----------------------------------------------------------------------
        public event NetworkDeviceFoundListener NetworkDeviceFound
        {
            add
            {
                _checkIfStandardMode();
                // The handler is attached on the engine thread; true selects subscribe in the
                // service, and false in remove selects unsubscribe.
                _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_subUnsubscribeNetworkDeviceFoundService), makeParameterList(value, true));
            }
            remove
            {
                _checkIfStandardMode();
                _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_subUnsubscribeNetworkDeviceFoundService), makeParameterList(value, false));
            }
        }

        //----------------------------------------------------------------------
        public INetworkDevice[] DevicesDiscovered
        {
            get
            {
                _checkIfStandardMode();
                return (INetworkDevice[])_asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_asynchGetDevicesDiscovered), makeParameterList(null));
            }
        }

        //----------------------------------------------------------------------
        public bool ExploreDevice(INetworkDevice dev)
        {

            _checkIfStandardMode();
            // Slot 0 holds the progress handler, null here, and slot 1 the device, in the order
            // _exploreDeviceService reads them.
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_exploreDeviceService), makeParameterList(null, dev));
        }

        //----------------------------------------------------------------------
        public bool ExploreDevice(INetworkDevice dev, LongOperationProgressUpdate progress)
        {
            _checkIfStandardMode();
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_exploreDeviceService), makeParameterList(progress, dev));
        }

        //----------------------------------------------------------------------
        public ILonProfile getProfile(ILonNetworkDevice dev, bool bulkMode)
        {
            _checkIfStandardMode();
            return (ILonProfile)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_getProfileService), makeParameterList(dev, bulkMode));
        }

        //----------------------------------------------------------------------
        public LongOperationResult Scan(string domain, ScanError scanErrorHandler)
        {
            _checkIfStandardMode();
            // The slot order of progress, error handler and domain matches _scanService; this
            // blocking form passes no progress handler.
            return (LongOperationResult)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_scanService), makeParameterList(null, scanErrorHandler, domain));
        }

        //----------------------------------------------------------------------
        public LongOperationAbortResult AbortScan()
        {
            _checkIfStandardMode();
            // Calls the server directly on the caller's thread instead of enqueueing a request, so
            // it does not wait for the engine to reach it.
            return loomInterface.AbortScan();
        }

        //----------------------------------------------------------------------
        public event ServicePinReceivedListener ServicePinReceived
        {
            add
            {
                _checkIfStandardMode();
                _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_subUnsubscribeServicePinReceivedService), makeParameterList(value, true));
            }
            remove
            {
                _checkIfStandardMode();
                _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_subUnsubscribeServicePinReceivedService), makeParameterList(value, false));
            }
        }

        //----------------------------------------------------------------------
        public bool ImportCatalog(string catalogAddOnFileName)
        {
            // A static call on the server type that neither uses the engine nor checks the mode;
            // CatalogPath is read from the live loom client.
            return LoomNetworkInterfaceServer.ImportCatalog(catalogAddOnFileName, CatalogPath);
        }

        //----------------------------------------------------------------------
        public bool addDeviceByNeuronID(string neuronID)
        {
            _checkIfStandardMode();
            return (bool)_asynchEngine.EnqueueRequestAndWait(_clientID, 0,
                        new GenericActionPar(_addDeviceByNeuronIDService), makeParameterList(neuronID));
        }

        //----------------------------------------------------------------------
        public long asynchExploreDevice(AsynchRequestEvent result, JALBERIO.Network.INetworkDevice dev)
        {
            _checkIfStandardMode();
            // Returns a request ID usable with cancelRequest; the bool from the exploration is
            // delivered through result.
            return _asynchEngine.EnqueueRequest(_clientID, 0,
                        new GenericActionPar(_exploreDeviceService), makeParameterList(null, dev), result);
        }

        //----------------------------------------------------------------------
        public long asynchGetProfile(ILongOperationObserver observer, ILonNetworkDevice dev, bool bulkMode)
        {
            throw new Exception("TBD");
        }

        //----------------------------------------------------------------------
        public long asynchScan(LongOperationProgressUpdate progrListener, AsynchRequestEvent scanComplete, ScanError errorHandler, string domain)
        {
            _checkIfStandardMode();
            // progrListener takes slot 0, like the progress handler of ExploreDevice; scanComplete
            // is the completion event for this request.
            return _asynchEngine.EnqueueRequest(_clientID, 0,
                        new GenericActionPar(_scanService), makeParameterList(progrListener, errorHandler, domain), scanComplete);
        }


        //----------------------------------------------------------------------
        public long asynchAddDeviceByNeuronID(AsynchRequestEvent result, string neuronID)
        {
            _checkIfStandardMode();
            return _asynchEngine.EnqueueRequest(_clientID, 0,
                        new GenericActionPar(_addDeviceByNeuronIDService), makeParameterList(neuronID), result);
        }


        //----------------------------------------------------------------------
        private object _createLoomService(params object[] args)
        {
            // Constructed inside the engine request, so the server is created on the engine
            // thread; args is not read.
            _loomClient = new LoomNetworkInterfaceServer();
            return null;
        }

        //----------------------------------------------------------------------
        private object _openNetworkService(params object[] args)
        {
            // The slots arrive in the order OpenNetwork packed them: name, then the boxed mode
            // unboxed with (int).
            string interfaceName = (string)args[0];
            int mode = (int)args[1];

            return loomInterface.OpenNetwork(interfaceName, mode);
        }

        //----------------------------------------------------------------------
        private object _removeDeviceService(params object[] args)
        {
            INetworkDevice dev = (INetworkDevice)args[0];

            return loomInterface.RemoveDevice(dev);
        }

        //----------------------------------------------------------------------
        private object _setLogicalAddressService(params object[] args)
        {
            string address = (string)args[0];

            return loomInterface.SetLogicalAddress(address);
        }

        //----------------------------------------------------------------------
        private object _closeNetworkService(params object[] args)
        {
            return loomInterface.CloseNetwork();
        }

        //----------------------------------------------------------------------
        private object _exploreDeviceService(params object[] args)
        {
            object lResult;

            LongOperationProgressUpdate progress = (LongOperationProgressUpdate)args[0];
            JALBERIO.Network.INetworkDevice dev = (JALBERIO.Network.INetworkDevice)args[1];

            // The handler is attached only for this exploration and removed in finally, so it is
            // detached even when ExploreDevice throws.
            loomInterface.progress += progress;

            try
            {
                lResult = loomInterface.ExploreDevice(dev);
            }
            finally
            {
                loomInterface.progress -= progress;
            }

            return lResult;
        }

        //----------------------------------------------------------------------
        private object _scanService(params object[] args)
        {
            LongOperationProgressUpdate progress = (LongOperationProgressUpdate)args[0];
            ScanError errorHandler = (ScanError)args[1];
            string domain = (string)args[2];

            // errorHandler is handed to the server's Scan; its LongOperationResult goes back as
            // the request's result.
            return loomInterface.Scan(domain, errorHandler);
        }

        //----------------------------------------------------------------------
        private object _asynchGetAvailableNetworkInterfaces(params object[] args)
        {
            // Read on the engine thread on behalf of the blocking property.
            return loomInterface.AvailableNetworkInterfaces;
        }

        //----------------------------------------------------------------------
        private object _asynchGetDevicesDiscovered(params object[] args)
        {
            return loomInterface.DevicesDiscovered;
        }

        //----------------------------------------------------------------------
        private object _subUnsubscribeNetworkDeviceFoundService(params object[] args)
        {
            NetworkDeviceFoundListener listener = (NetworkDeviceFoundListener)args[0];
            bool bSubscribe = (bool)args[1];

            // Removal matches handlers by delegate equality, so remove must be given a delegate
            // equal to the one that was added.
            if (bSubscribe) loomInterface.NetworkDeviceFound += listener;
            else loomInterface.NetworkDeviceFound -= listener;

            return null;
        }

        //----------------------------------------------------------------------
        private object _subUnsubscribeServicePinReceivedService(params object[] args)
        {
            ServicePinReceivedListener listener = (ServicePinReceivedListener)args[0];
            bool bSubscribe = (bool)args[1];

            if (bSubscribe) loomInterface.ServicePinReceived += listener;
            else loomInterface.ServicePinReceived -= listener;

            return null;
        }

        //----------------------------------------------------------------------
        private object _addDeviceByNeuronIDService(params object[] args)
        {
            string neuronID = (string)args[0];
            // Returns the server's bool boxed; the blocking caller unboxes it, and the asynch
            // caller gets it through its event.
            return loomInterface.addDeviceByNeuronID(neuronID);
        }

        //----------------------------------------------------------------------
        private object _getProfileService(params object[] args)
        {
            ILonNetworkDevice dev = (ILonNetworkDevice)args[0];
            bool bulkMode = (bool)args[1];
            throw new Exception("TBD");
        }
       
       #region private tools
        //----------------------------------------------------------------------
        private LoomNetworkInterfaceServer loomInterface
        {
            // Valid once _createLoomService has run and until _destroyLoomService clears
            // _loomClient.
            get { return (LoomNetworkInterfaceServer)_loomClient; }
        }
        #endregion
    }
}
