/*
 * Base class for driver services. It stores the service type name, a connected flag that the
 * driver sets, and a busy flag guarded by a lock, which the service table polls before the driver
 * is closed.
 */
using System;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    internal abstract class BACnetService : IBACnetService 
    {
        protected BACnetService(string serviceType)
        {
            _serviceType   = serviceType;
            _csLockBusy    = new object();
        }

        protected virtual void _busyStatus(bool b)
        {            
            // The same lock guards the read in IsBusy, so a writer and a polling reader on
            // different threads see a consistent value.
            lock (_csLockBusy)
            {
                _isBusy = b;
            }            
        }

        public virtual bool IsBusy()
        {
            bool ret;
            lock (_csLockBusy)
            {
                ret = _isBusy;
            }
            return ret;
        }

        public virtual string ServiceType
        {
            get { return _serviceType; }
        }


        public virtual bool IsConnected
        {
            // Unlike the busy flag this one is not locked; BACnetServicesImp sets it when the
            // driver opens or closes.
            set { _isConnected =value; }
            get { return _isConnected; }
        }

        private bool        _isConnected;
        private bool        _isBusy;
        private object      _csLockBusy;
        private string      _serviceType = String.Empty;
    }
}
