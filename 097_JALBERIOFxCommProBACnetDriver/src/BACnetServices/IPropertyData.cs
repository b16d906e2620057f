/*
 * One BACnet property value with its ids, array index, write priority, relinquish flag, error code
 * and validity check.
 */
namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    public interface IPropertyData
    {
        bool IsValid();
        int ObjectId { get; set; }
        int PropertyId { get; set; }
        int ArrayIndex { get; set; }
        int Priority { get; set; }
        string Value { get; set; }
        bool Relinquish { get; set; }
        int ErrorCode { get; set; }
    }
}
