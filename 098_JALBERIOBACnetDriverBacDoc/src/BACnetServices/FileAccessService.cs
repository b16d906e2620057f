/*
 * Wraps the native driver's atomic file read and write calls. Both methods convert the int
 * arguments to the native unsigned type and return the native status code, where 0 means success.
 * On an access violation they log it and return -1 instead of throwing.
 */
using System;
using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.Utilities.Tracer;

namespace JALBERIO.BACnet.Driver.BacDoc.BACnetServices
{
    class FileAccessService : BACnetService, IFileAccessService
    {
        #region IFileAccessService members
        public FileAccessService(JALBERIOBacDocLib.IBacDocDriver driver) 
            : base(ServiceTypeEnum.FileAccess.ToString())
        {
            _driver        = driver;
            _weakRefDriver = new WeakReference(_driver);
        }

        public int AtomicReadFile(int deviceId, int objInstance, int start, ref short count, out byte[] pData)
        {
            int ret = -1;
            pData = null;
            object data=null;
            try
            {
                // Arguments are converted to uint for the native call. count is passed by
                // reference, so the native call may change it.
                ret = _driver.AtomicReadFile((uint)deviceId, (uint)objInstance, (uint)start, ref count, ref data);
                if(ret == 0)
                {
                    // Data is taken only on status 0, otherwise pData stays null. The returned
                    // object must be a byte array for this cast to succeed.
                    pData=(byte[])data;
                }
            }
            catch (System.AccessViolationException e) { LogTracer.WriteException("AtomicReadFile", e); }
            return     ret;
        }

        public int AtomicWriteFile(int deviceId, int objInstance, ref int start, short count, byte[] pData)
        {
            int ret = -1;
            try
            {
                // Boxed as object because the native call takes the data by reference as an
                // object.
                Object oData = pData;
                // The native call may update the start position; the new value is copied
                // back to start.
                uint   tmp   = (uint)start;
                ret = _driver.AtomicWriteFile((uint)deviceId, (uint)objInstance, ref tmp, count, ref oData);
                start = (int)tmp;
            }
            catch (System.AccessViolationException e) { LogTracer.WriteException("AtomicWriteFile", e); }
            return     ret;
        }
        #endregion

        #region Private fields
        /// <summary>
        /// The same native driver instance that BACnetDriver opens and closes.
        /// </summary>
        JALBERIOBacDocLib.IBacDocDriver  _driver=null;
        private WeakReference       _weakRefDriver;
        #endregion
    }
}
