/*
 * Builds an IHWResources set for one device and firmware version, with parameter values set per
 * resource type before GetResult returns it.
 */
using JALBERIO.Common.Resources;

namespace JALBERIO.Common.Application.Data
{
    public interface IHwResourcesBuilder : IUnknownBuilder
    {
        void AddHwResources(string strDeviceID, string strDevFwVersion);
        void SetHwResourceParameterValue(eResourceType ResourceType, string strParameterID, string strValue);
        IHWResources GetResult();
    }
}
