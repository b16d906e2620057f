/*
 * Builds and owns the driver's service objects, one per ServiceTypeEnum key, all sharing the
 * native driver passed in. The driver looks services up here, sets their connected flag on open
 * and close, and asks whether any of them is busy before closing.
 */
using System.Collections.Generic;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    /// <summary>
    /// Implement all supported services.
    /// </summary>
    class BACnetServicesImp
    {
        JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings    _settings;
        private Dictionary<ServiceTypeEnum, IBACnetService> _serviceTable = new Dictionary<ServiceTypeEnum, IBACnetService>();


        public BACnetServicesImp(JALBERIOBacDocLib.IBacDocDriver driver, JALBERIO.FxCommProBACnet.Driver.IBACnetDriverSettings settings)
        {
            _settings = settings;
            initServices(driver);
        }

        private void initServices(JALBERIOBacDocLib.IBacDocDriver driver)
        {            
            IBACnetService service;
            // Receives the GeneralSettings object that the settings hold at construction time.
            service = new ObjectAccessService(driver, _settings.GeneralSettings);
            // Dictionary.Add throws on a repeated key, so each type is registered only once.
            _serviceTable.Add(ServiceTypeEnum.objectAccess, service);
            service = new RemoteDeviceManagementService(driver);
            _serviceTable.Add(ServiceTypeEnum.RemoteDeviceManagement, service);
            service = new FileAccessService(driver);
            _serviceTable.Add(ServiceTypeEnum.FileAccess, service);
        }

        public IBACnetService getService(ServiceTypeEnum s)
        {
            IBACnetService ret = null;
            // TryGetValue leaves ret null for a type that is not registered.
            _serviceTable.TryGetValue(s,out ret);
            return ret;
        }

        public void updateDriverStatus(bool connected)
        {
            foreach (IBACnetService service in _serviceTable.Values)
            {
                service.IsConnected = connected;
            }
        }

        public bool RequestPending()
        {
            bool ret = false;
            foreach (IBACnetService asyncInvoke in _serviceTable.Values)
            {
                // Each entry is cast to BACnetService to reach IsBusy; |= keeps checking every
                // service and the result is true if any one is busy.
                BACnetService async = asyncInvoke as BACnetService;
                ret |= async.IsBusy();
            }
            return ret;
        }

    }
}
