/*
 * Adapts a native BacDoc driver object to the IBACnetDriver interface. The constructor creates the
 * native driver, loads settings from the INI file and builds the service table, which shares both
 * the native driver and the settings object with this class. Open and Close change the opened flag
 * and push it to every service as its connected state. Close first waits until no service reports
 * busy. Callers get settings as a clone and replace them through a copy that is then saved back to
 * the INI file.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;

namespace JALBERIO.BACnet.Driver.BacDoc
{
    class BACnetDriver : JALBERIO.FxCommProBACnet.Driver.IBACnetDriver
    {
        private 
        JALBERIOBacDocLib.IBacDocDriver              _IBacDocDriver;
        bool                                    _isOpened;
        BACnetServices.BACnetServicesImp        _services;
        BACnetDriverSettings                    _settings;


        public BACnetDriver()
        {
            // Create BacDoc driver instance.
            _IBacDocDriver  = new JALBERIOBacDocLib.BacDocDriverClass();
            _settings       = new BACnetDriverSettings();
            // Loads from bacdoc.ini in the application base directory; keys that are absent keep
            // or fall back to their defaults.
            _settings.SerializeData(JALBERIO.FxCommProBACnet.Driver.SerializeMode.eLoad);
            _services       = new BACnetServices.BACnetServicesImp(_IBacDocDriver, _settings);
        }

        #region IBACnetDriver members
        public JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings DriverSettings()
        {
            // Returns a deep copy, so changes made by the caller do not reach the driver until
            // they are passed back through the setter.
            return (JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings)_settings.Clone();
        }
        
        public void DriverSettings(JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings d)
        {
            // Copy takes the caller's sub-settings objects by reference, then the combined result
            // is written to the INI file.
            _settings.Copy(d);
            _settings.SerializeData(JALBERIO.FxCommProBACnet.Driver.SerializeMode.eSave);
        }
        
        public int Open(JALBERIO.FxCommProBACnet.Driver.ConnectionType c)
        {
            Check.Ensure(false == IsOpened());
            int ret=-1;
            try
            {
                // The native call returns 0 on success, and only then is the driver marked opened
                // and the services marked connected. Any other code is returned unchanged, and so
                // is -1 when an access violation is caught before ret is assigned.
                ret = _IBacDocDriver.Open((uint)c);
                if (ret == 0) { _isOpened = true; _services.updateDriverStatus(_isOpened); }
            }
            catch (System.AccessViolationException e) { LogTracer.WriteException("Open", e); }
            return ret;
        }
        
        public void Close()
        {
            try
            {
                // Polls every 20 ms until no service reports busy, so the native driver is not
                // closed while a request is still running.
                bool pendingRequest = _services.RequestPending();
                while (pendingRequest)
                {
                    LogTracer.WriteMessage("pendingRequest detect...waiting");
                    System.Threading.Thread.Sleep(20);
                    pendingRequest = _services.RequestPending();
                }
                _IBacDocDriver.Close();
                // Reached only after the native close returns; an access violation there leaves
                // the opened flag and the services' connected state unchanged.
                _isOpened = false;
                _services.updateDriverStatus(_isOpened);
            }
            catch (System.AccessViolationException e) { LogTracer.WriteException("Close", e); }
        }

        public bool IsOpened()
        {
            return _isOpened;
        }

        public List<JALBERIO.FxCommProBACnet.Driver.BACnetServices.ServiceTypeEnum> SupportedService()
        {
            return null;
        }

        public JALBERIO.FxCommProBACnet.Driver.BACnetServices.IBACnetService GetService(JALBERIO.FxCommProBACnet.Driver.BACnetServices.ServiceTypeEnum s)
        {
            // Returns null for a service type that has no entry in the table.
            return _services.getService(s);
        }
        #endregion
    }
}
