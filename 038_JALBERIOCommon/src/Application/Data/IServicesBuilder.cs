/*
 * Builds an IServices set for one device and firmware version. Parameter values, nested parameter
 * counts and a default message are set per service type before GetResult returns the set.
 */
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Application.Data
{
    public interface IServicesBuilder : IUnknownBuilder
    {
        void AddServices(string strDeviceID, string strDevFwVersion);
        void SetServiceParameterValue(eServiceType ServiceType, string strFullParameterID, string strValue);
        void UpdateNestedServiceParameterCount(eServiceType ServiceType, string strParameterID, int nCount);
        void SetServiceDefaultMessage(eServiceType ServiceType, string strValue);
        IServices GetResult();
    }
}
