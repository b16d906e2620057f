/*
 * Read-only summary of a device application: counts of objects, AI, AO, DI, DO and channels, plus
 * the AI and AO channel setups and the distinct object instances.
 */
using JALBERIO.Common.Collections;

namespace JALBERIO.Common.Application
{
    public interface IDeviceApplicationInfo
    {
        int NumberOfObjects { get; }
        int NumberOfAI { get; }
        int NumberOfAO { get; }
        int NumberOfDI { get; }
        int NumberOfDO { get; }
        int NumberOfChannels { get; }
        GenericSet<string> AIChannelSetup { get; }
        GenericSet<string> AOChannelSetup { get; }
        GenericSet<IObjectInstance> DistinctObjects { get; }
    }
}
