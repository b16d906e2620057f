/*
 * Turns application service calls into requests on a shared Worker queue. Each public method casts
 * its interface argument to the concrete device class and has that device build the request. It
 * then enqueues the request. When Enqueue returns -1, the method clears the whole queue and
 * returns false; otherwise it returns true. The manager only builds and queues requests; it does
 * not run them itself.
 */
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.FXCommProN2.Server;
using System.Collections.Generic;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Manage all services. Create the appropriate requests for each call asked by the Application,
    /// And fills the Worker queue with them.
    /// </summary>
    internal class N2ServicesManager
    {
        private IN2NetworkServer _server = null;
        private Worker _worker = null;

        public N2ServicesManager(IN2NetworkServer server, Worker worker)
        {
            _server = server;
            _worker = worker;
        }

        /// <summary>
        /// Send a time synchronisation of all the Devices in the list. There will be one request per Device.
        /// </summary>
        public bool SendTimeSynchronization(List<IN2Device> DevicesList)
        {
            WorkerRequest Request;

            // An empty list queues nothing and returns true. With three devices where the third
            // enqueue fails, ClearQueue also removes the first two requests. As a result, no
            // partial synchronisation is left waiting.
            foreach (IN2Device CurrentDev in DevicesList)
            {
                // The list must hold N2Device instances. For any other IN2Device, "as" yields null
                // and the next line throws NullReferenceException.
                N2Device Device = CurrentDev as N2Device;
                // One request per device, so every device in the list gets its own queue entry.
                Request = Device.CreateTimeSynchRequest(1);
                if (_worker.Enqueue(Request) == -1)
                {
                    // ClearQueue empties everything waiting in the worker, not only this call's
                    // requests, so one failure also discards work queued earlier.
                    _worker.ClearQueue();
                    return false;
                }
            }
            return true;
        }

        public bool ForceApplicationRunStatus(IFxDevice Device, eForceApplicationStatus Status)
        {
            WorkerRequest Request;

            // Device must be an FxDevice, or the null from "as" makes the next line throw.
            FxDevice CurrentDevice = Device as FxDevice;
            Request = CurrentDevice.CreateForceApplicationRunStatusRequest(1, Status);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }

        public bool OpenSubNet(IN2NetworkInterface iFace, IFxMasterDevice MasterDevice, bool IsPhysical)
        {
            WorkerRequest Request;

            // MasterDevice must be an FxMasterDevice, for the same reason. The attach, detach and
            // close methods below rely on the same cast.
            FxMasterDevice CurrentDevice = MasterDevice as FxMasterDevice;
            Request = CurrentDevice.CreateOpenSubNetRequest(1, iFace, IsPhysical);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }

        public bool CloseSubNet(IFxMasterDevice MasterDevice, bool ForceApplicationToRun)
        {
            WorkerRequest Request;

            FxMasterDevice CurrentDevice = MasterDevice as FxMasterDevice;
            Request = CurrentDevice.CreateCloseSubNetRequest(1, ForceApplicationToRun);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }

        public bool AttachDevice(IFxMasterDevice MasterDevice, IPassThroughDevice DeviceToAttach)
        {
            WorkerRequest Request;

            FxMasterDevice CurrentDevice = MasterDevice as FxMasterDevice;
            Request = CurrentDevice.CreateAttachDeviceRequest(1, DeviceToAttach);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }


        public bool DetachDevice(IFxMasterDevice MasterDevice, IPassThroughDevice DeviceToDetach)
        {
            WorkerRequest Request;

            FxMasterDevice CurrentDevice = MasterDevice as FxMasterDevice;
            Request = CurrentDevice.CreateDetachDeviceRequest(1, DeviceToDetach);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }

        public bool TrendUpload(IFxDevice Device, string DestinationPath, bool ClearBufferEnabled)
        {
            WorkerRequest Request;

            FxDevice CurrentDevice = Device as FxDevice;
            // Unlike the other requests, which pass 1 as the first argument, this one is built
            // with 0.
            Request = CurrentDevice.CreateTrendUploadRequest(0, DestinationPath, ClearBufferEnabled);
            if (_worker.Enqueue(Request) == -1)
            {
                _worker.ClearQueue();
                return false;
            }
            return true;
        }
    }
}
