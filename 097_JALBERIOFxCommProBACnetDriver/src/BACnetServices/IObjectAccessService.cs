/*
 * Reads and writes BACnet properties synchronously, addressing a device either by id or by an
 * IDirectAddressParameter. Some ReadProperty overloads take an explicit timeout alongside the
 * ServiceTimeout property. Each call returns an int and passes results back through its
 * IPropertyData arguments.
 */
using System.Collections.Generic;

namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    public interface IObjectAccessService : IBACnetService
    {
        int ServiceTimeout { get; set; }
        int ReadProperty(int deviceId, ref IPropertyData pValue);
        int ReadProperty(int deviceId, ref IPropertyData pValue, int timeout);
        int ReadProperty(IDirectAddressParameter directAddress, ref IPropertyData pValue);
        int ReadProperty(IDirectAddressParameter directAddress, ref IPropertyData pValue, int timeout);
        int ReadPropertyMultiple(int deviceId, ref List<IPropertyData> pValueList);
        int WriteProperty(int deviceId, IPropertyData pValue);
        int WriteProperty(IDirectAddressParameter directAddress, IPropertyData pValue);
        int WritePropertyMultiple(int deviceId, List<IPropertyData> pValueList);
        void AbortCurrentService();

        //async service
        int RequestReadProperty(int deviceId, ref IPropertyData pValue);
        /// <summary>
        /// Takes the int handle of a pending request; FreePendingRequest releases one.
        /// </summary>
        int OnCompleteRequest(int handle, ref IPropertyData pValue);
        int RequestReadPropertyMultiple(int deviceId, ref IList<IPropertyData> pValueList);
        /// <summary>
        /// errorCode is out, so it is assigned whenever the call returns normally.
        /// </summary>
        int OnCompleteMultipleRequest(int handle, out int errorCode, ref IList<IPropertyData> pValueList);
        void FreePendingRequest(int handle);
    }
}
