/*
 * Runs a caller-supplied manageability check on a device inside a worker thread, so the UI thread
 * stays responsive. analyzeDeviceFromNetwork starts the worker, then pumps Windows messages every
 * 100 ms until the worker clears the volatile _bRun flag, and returns the result the worker stored
 * in _bResult. isManageableDevice must be set beforehand.
 */
using System;
using System.Threading;

using JALBERIO.Network.LON.LoomWrapper;
using JALBERIO.PlugIns.LON.Common;
using System.Windows.Forms;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
    internal class NetworkEngine : IDisposable
    {
        private volatile Boolean _bRun;
        private String _neuronID;
        private Boolean _bResult;

        public CheckConditionOnDeviceFromNetwork isManageableDevice;

        public void Dispose() { }

        public Boolean analyzeDeviceFromNetwork(String neuronID)
        {
            if (isManageableDevice == null) throw new Exception("isManageableDevice requires to be set");

            _neuronID = neuronID;

            Thread thrd = new Thread(_analyzeDeviceFromNetwork);
            thrd.Name = "NE:analyzeDevice";
            _bRun = true;
            thrd.Start();
            // DoEvents lets the form keep handling input and repainting while the caller blocks
            // here waiting for the worker.
            while (_bRun)
            {
                Application.DoEvents();
                Thread.Sleep(100);
            }
            return _bResult;
        }
        /// <summary>
        /// Any exception, from opening the device or from the check, yields false. The finally
        /// block clears _bRun in every case, so the waiting loop always ends.
        /// </summary>
        private void _analyzeDeviceFromNetwork()
        {
            _bResult = false;
            try
            {
                LoomNetworkDevice networkDevice = new LoomNetworkDevice(_neuronID);
                networkDevice.FireEventsDuringBlockingOperation = true;
                _bResult = isManageableDevice(networkDevice);
                networkDevice.Dispose();
            }
            catch (Exception) { _bResult = false; }
            finally { _bRun = false; }
        }
    }
}
