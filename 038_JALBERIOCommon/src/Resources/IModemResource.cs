/*
 * Adds modem settings to a hardware resource as parameters: modem type, dial, ring count, retries,
 * auto-baud, init string and card PIN.
 */
using JALBERIO.Common.Services;

namespace JALBERIO.Common.Resources
{
    public interface IModemResource : IHWResource
    {
        IParameter ModemType { get; }
        IParameter Dial { get; }
        IParameter RingNumbers { get; }
        IParameter NumberOfRetries { get; }
        IParameter AutoBaud { get; }
        IParameter InitString { get; }
        IParameter CardPin { get; }
    }
}
