/*
 * Wraps a loom client so that every access to it runs as a request on an AsynchEngine, which is
 * either created and started here or shared and handed in. Blocking methods enqueue a private
 * service delegate and wait for its result. Asynch methods enqueue the same service, return a
 * request ID at once and report through an AsynchRequestEvent. An exclusive-mode key, guarded by a
 * lock on the instance, makes standard-mode calls throw while it is held. Dispose takes that mode,
 * disposes the loom client on the engine, and stops the engine only if this instance created it.
 */
using System;

using JALBERIO.Common.AsynchEngine;
using JALBERIO.Network;

using Trace = System.Diagnostics.Trace;

namespace JALBERIO.Network.LON.LoomWrapper
{
    /// <summary>
    /// Subclasses must assign _loomClient before the value and NOP members are used, since those
    /// members all dereference it.
    /// </summary>
    public abstract class EngineBasedLoomClient
    {
        /// <summary>
        /// Created on first access by dataProvider and reused after that.
        /// </summary>
        private IValueProvider _dataProvider = null;
        private IAsynchValueProvider _asynchValueProvider = null;
        protected AsynchEngine _asynchEngine;
        protected LoomClient    _loomClient;
        /// <summary>
        /// ID this client passes with every request it enqueues, obtained from the engine at
        /// construction.
        /// </summary>
        protected readonly int   _clientID;
        /// <summary>
        /// True when the engine was handed in; Dispose then leaves it running for its other users.
        /// </summary>
        private bool _bSharedEngine;

        //exclusive mode support
        protected int _exclusiveModeKey = -1;
        // The enqueueing mode of the requests the client makes for itself.
        protected const int ENQUEUEING_MODE_ORIGINAL = 0;
        /// <summary>
        /// Source of the next exclusive-mode key; -1 in _exclusiveModeKey marks standard mode and
        /// is never issued as a key.
        /// </summary>
        private int _lastUsedExclusiveModeKey = 0;

        //----------------------------------------------------------------------
        public EngineBasedLoomClient(string name)
        {
            _bSharedEngine = false;

            // The owned engine is started here so that requests, such as a subclass creating its
            // loom client in its constructor, can be served at once.
            _asynchEngine = new AsynchEngine(name);
            _asynchEngine.Start();

            _clientID = _asynchEngine.CreateClientID();
        }

        //----------------------------------------------------------------------
        public EngineBasedLoomClient(AsynchEngine asynchEngine)
        {
            // The shared engine is used as given and is not started here.
            _asynchEngine = asynchEngine;
            _clientID = _asynchEngine.CreateClientID();
            _bSharedEngine = true;
        }

        //----------------------------------------------------------------------
        public int EnterExclusiveMode()
        {
            lock (this)
            {
                // Only one holder at a time; a second call before ExitExclusiveMode throws.
                if (_exclusiveModeKey != -1) throw new ExecutionEngineException("Already in exclusive mode!");

                // Example: the first call hands out 0 and leaves the counter at 1; when the
                // counter reaches int.MaxValue it restarts at 0, so keys stay within 0 to
                // int.MaxValue-1 and never equal -1.
                _exclusiveModeKey = _lastUsedExclusiveModeKey++;
                if (_lastUsedExclusiveModeKey == int.MaxValue) _lastUsedExclusiveModeKey = 0;
            }

            // Outside the lock, a QUEUE_ONLY no-op, which needs no key check, makes a round trip
            // through the engine before the key is returned.
            blockingNOP(_exclusiveModeKey, NOPDeepth.QUEUE_ONLY);

            return _exclusiveModeKey;
        }

        //----------------------------------------------------------------------
        public bool ExitExclusiveMode(int exclusiveModeKey)
        {
            bool bResult;

            lock (this)
            {
                if (_exclusiveModeKey == -1)  throw new ExecutionEngineException("Not in exclusive mode!");
                // The mode is cleared even when the key does not match; the result only tells the
                // caller whether it held the key.
                bResult = (_exclusiveModeKey == exclusiveModeKey);
                _exclusiveModeKey = -1;
            }

            return bResult;
        }

        //----------------------------------------------------------------------
        public int MeasurementSystemIndex
        {
            // Read and written directly on the loom client on the caller's thread, not through the
            // engine queue.
            get { return _loomClient.MeasurementSystemIndex; }
            set { _loomClient.MeasurementSystemIndex = value; }
        }

        //----------------------------------------------------------------------
        public string CatalogPath
        {
            get { return _loomClient.CatalogPath; }
            set { _loomClient.CatalogPath = value; }
        }

        //----------------------------------------------------------------------
        public IValueProvider dataProvider
        {
            get
            {
                // The provider forwards to the blocking methods below, so interface users still go
                // through the engine and the standard-mode check.
                if (_dataProvider == null) _dataProvider = new EngineValueProvider(this);
                return _dataProvider;
            }
        }

        //----------------------------------------------------------------------
        public JALBERIO.Network.IJCIValue blockingGetBaseItemValue(IBaseItem baseItem)
        {
            _checkIfStandardMode();
            // The engine hands back the service's result as object, and it is cast to the value
            // type here.
            return (IJCIValue)_asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_getBaseItemValueService), makeParameterList(baseItem));
        }

        //----------------------------------------------------------------------
        public void blockingSetBaseItemValue(IBaseItem baseItem, IJCIValue newValue)
        {
            _checkIfStandardMode();
            _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(_setBaseItemValueService), makeParameterList(baseItem, newValue));
        }

        //----------------------------------------------------------------------
        public IAsynchValueProvider asynchDataProvider
        {
            get
            {
                if (_asynchValueProvider == null) _asynchValueProvider = new EngineAsynchValueProvider(this);
                return _asynchValueProvider;
            }
        }

        //----------------------------------------------------------------------
        public void Dispose()
        {
            GC.SuppressFinalize(this);
            Dispose(true);
        }

        //----------------------------------------------------------------------
        protected virtual void Dispose(bool bDisposing)
        {
            // Only the disposing branch does any work.
            if (bDisposing)
            {
                // Taking exclusive mode first makes later standard-mode calls from other threads
                // throw; the failure when the mode is already held is swallowed so that teardown
                // continues.
                try { EnterExclusiveMode(); }
                catch (Exception) { }
        
                // Runs _destroyLoomService on the engine and waits; any error is swallowed so the
                // engine is still stopped.
                try { _destroyLoom(); }
                catch(Exception) {}

                if(!_bSharedEngine)
                {
                    if (_asynchEngine != null)
                    {
                        // Only an owned engine is stopped; the field is cleared so that a second
                        // Dispose skips this step.
                        _asynchEngine.Stop();
                        _asynchEngine = null;
                    }
                }
            }
        }

        //----------------------------------------------------------------------
        public int cancelRequest(long requestID)
        {
            //this may be risky if a callback was not terminated - in that case a client may receive a non
            //requested result - or even it could mess with the reception handler!!.
            return _asynchEngine.CancelRequest(requestID);
        }
        
        //----------------------------------------------------------------------
        protected object[] makeParameterList(params object[] parList)
        {
            // Wraps the argument array as the single element of a new array, so the engine can
            // hand the inner array to the service as its args. Example:
            // makeParameterList(baseItem, newValue) gives { {baseItem, newValue} }, while
            // makeParameterList(null) gives { null }, because a lone null literal binds as the
            // params array itself.
            object[] result = { parList };
            return result;
        }

        //----------------------------------------------------------------------
        public void blockingNOP(int exclusiveAccessKey, NOPDeepth deepth)
        {
            // Rights are checked only for depths other than TOUCH_ENGINE and QUEUE_ONLY; those two
            // run with any key.
            if (deepth != NOPDeepth.TOUCH_ENGINE && deepth != NOPDeepth.QUEUE_ONLY)  _checkRights(exclusiveAccessKey);

            _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new GenericActionPar(this.NOPService), makeParameterList(deepth));
        }

        //----------------------------------------------------------------------
        public void blockingNOP()
        {
            _checkIfStandardMode();
            // After the standard-mode check the key is -1, so this only makes a round trip through
            // the queue.
            blockingNOP(_exclusiveModeKey, NOPDeepth.QUEUE_ONLY);
        }

        //----------------------------------------------------------------------
        private void _destroyLoom()
        {
            // MethodInvoker takes no arguments, so no parameter list is passed.
            _asynchEngine.EnqueueRequestAndWait(_clientID, 0, new System.Windows.Forms.MethodInvoker(_destroyLoomService), null);
        }


        //----------------------------------------------------------------------
        public long asynchNOP(AsynchRequestEvent result, NOPDeepth deepth)
        {
            // Takes no key, so deeper NOPs are refused while any exclusive mode is held, even to
            // the key's holder.
            if (deepth != NOPDeepth.TOUCH_ENGINE && deepth != NOPDeepth.QUEUE_ONLY)  _checkIfStandardMode();

            return _asynchEngine.EnqueueRequest(_clientID, 0, new GenericActionPar(this.NOPService), makeParameterList(deepth), result);
        }

        //----------------------------------------------------------------------
        public long asynchGetBaseItemValue(AsynchRequestEvent result, JALBERIO.Network.IBaseItem baseItem)
        {
            _checkIfStandardMode();
            // Returns the request ID at once; the value arrives through result, and the ID can be
            // passed to cancelRequest.
            return _asynchEngine.EnqueueRequest(_clientID, 0, new GenericActionPar(_getBaseItemValueService), makeParameterList(baseItem), result);
        }

        //----------------------------------------------------------------------
        public long asynchSetBaseItemValue(AsynchRequestEvent result, IBaseItem baseItem, IJCIValue newValue)
        {
            _checkIfStandardMode();
            return _asynchEngine.EnqueueRequest(_clientID, 0, new GenericActionPar(_setBaseItemValueService), makeParameterList(baseItem, newValue), result);
        }
        
        //----------------------------------------------------------------------
        private object _getBaseItemValueService(params object[] args)
        {
            // Runs on the engine; args is the inner array built by makeParameterList.
            IBaseItem baseItem = (IBaseItem)args[0];
            return _loomClient.dataProvider.getBaseItemValue(baseItem);
        }

        //----------------------------------------------------------------------
        private object _setBaseItemValueService(params object[] args)
        {
            IBaseItem baseItem = (IBaseItem)args[0];
            IJCIValue newValue = (IJCIValue)args[1];
            _loomClient.dataProvider.setBaseItemValue(baseItem, newValue);
            // The setter yields no value, so a blocking caller receives null.
            return null;
        }
        
        //----------------------------------------------------------------------
        private void _destroyLoomService()
        {
            // The null check makes a second destroy, or a subclass that never created a client, do
            // nothing.
            if (_loomClient != null)
            {
                _loomClient.Dispose();
                _loomClient = null;
            }
        }

        //----------------------------------------------------------------------
        protected virtual object NOPService(params object[] args)
        {
            NOPDeepth deepth = (NOPDeepth)args[0];

            // QUEUE_ONLY does nothing beyond reaching the engine, TOUCH_NETWORK is rejected, and
            // any other value is traced and ignored.
            switch (deepth)
            {
                case NOPDeepth.QUEUE_ONLY:
                    break;
                case NOPDeepth.TOUCH_NETWORK:
                    throw new Exception("Not supported for a NetworkInterface");

                //both implies:
                case NOPDeepth.TOUCH_DEVICE:
                case NOPDeepth.TOUCH_ENGINE:
                    _loomClient.NOP();
                    break;

                default:
                    Trace.WriteLine("unexpected NOP deepth");
                    break;
            }

            return null;
        }
        

        //----------------------------------------------------------------------
        /// <exception cref="ExecutionEngineException">See exception text!</exception>
        protected void _checkIfStandardMode()
        {
            lock (this)
            {
                // Any held key blocks ordinary calls, including those from the key's holder.
                if (_exclusiveModeKey != -1) throw new ExecutionEngineException("RUNNING IN EXCLUSIVE MODE");
            }
        }

        //----------------------------------------------------------------------
        protected void _checkRights(int exclusiveAccessKey)
        {
            lock (this)
            {
                // In standard mode only -1 passes this check.
                if (exclusiveAccessKey != _exclusiveModeKey) throw new ExecutionEngineException("INVALID KEY");
            }
        }

        //----------------------------------------------------------------------
        private class EngineValueProvider : IValueProvider
        {
            private EngineBasedLoomClient _container;

            /// <summary>
            /// Holds the outer client and forwards both calls to its blocking methods.
            /// </summary>
            public EngineValueProvider(EngineBasedLoomClient container)
            {
                _container = container;
            }

            #region IValueProvider Members

            public IJCIValue getBaseItemValue(IBaseItem baseItem)
            {
                return _container.blockingGetBaseItemValue(baseItem);
            }

            public void setBaseItemValue(IBaseItem baseItem, IJCIValue newValue)
            {
                _container.blockingSetBaseItemValue(baseItem, newValue);
            }

            #endregion
        }

        //----------------------------------------------------------------------
        private class EngineAsynchValueProvider : IAsynchValueProvider
        {
            private EngineBasedLoomClient _container;

            public EngineAsynchValueProvider(EngineBasedLoomClient container)
            {
                _container = container;
            }

            #region IAsynchValueProvider Members

            public long asynchGetBaseItemValue(IBaseItem baseItem, AsynchRequestEvent result)
            {
                // Reaches the asynch methods through a cast to EngineBasedLoomNetworkDevice,
                // swapping the argument order to match the container's signatures.
                return ((EngineBasedLoomNetworkDevice)_container).asynchGetBaseItemValue(result, baseItem);
            }

            public long asynchSetBaseItemValue(IBaseItem baseItem, IJCIValue newValue, AsynchRequestEvent result)
            {
                return ((EngineBasedLoomNetworkDevice)_container).asynchSetBaseItemValue(result, baseItem, newValue);
            }

            public int cancelRequest(long requestID)
            {
                return ((EngineBasedLoomNetworkDevice)_container).cancelRequest(requestID);
            }

            #endregion
        }

    }
}
