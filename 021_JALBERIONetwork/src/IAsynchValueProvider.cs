/*
 * Asynchronous value access: get and set take a completion callback and return a request ID that
 * cancelRequest accepts.
 */
using JALBERIO.Common.AsynchEngine;

namespace JALBERIO.Network
{
    public interface IAsynchValueProvider
    {
        long asynchGetBaseItemValue(IBaseItem baseItem, AsynchRequestEvent result);
        long asynchSetBaseItemValue(IBaseItem baseItem, IJCIValue newValue, AsynchRequestEvent result);
        int cancelRequest(long requestID);
    }
}
