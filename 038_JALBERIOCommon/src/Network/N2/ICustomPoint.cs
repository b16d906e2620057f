/*
 * An N2 point carrying a settable RecordID string.
 */
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;

namespace JALBERIO.Common.Network.N2
{
    public interface ICustomPoint : IPoint
    {
        string RecordID
        { get; set;}
    }
}
