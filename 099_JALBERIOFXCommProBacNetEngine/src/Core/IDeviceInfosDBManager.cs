/*
 * Lookups keyed by a family id string. They give a controller's name, whether a named capability
 * is supported, and whether invalid records are skipped for that family.
 */
namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    //--------------------------------------------------------
    public interface IDeviceInfosDBManager
    //--------------------------------------------------------
    {
        string GetControllerName(string familyId);
        bool IsCapabilitySupported(string familyId, string capability);
        bool SkipInvalidRecord(string familyId);
    }
}
