/*
 * Atomic file reads and writes; count and start are ref, so calls may change them.
 */
namespace JALBERIO.FxCommProBACnet.Driver.BACnetServices
{
    public interface IFileAccessService : IBACnetService
    {
        int AtomicReadFile(int deviceId, int objInstance, int start, ref short count, out byte[] pData);
        int AtomicWriteFile(int deviceId, int objInstance, ref int start, short count, byte[] pData);
    }
}
