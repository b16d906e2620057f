/*
 * Exposes the limits and capabilities of trend support: maximum trend count, user name length,
 * sample period bounds and default, and flags for circular buffers, conditions and shared sample
 * periods.
 */
using JALBERIO.Common.Services;
using JALBERIO.Common.Events;

namespace JALBERIO.Common.Trends
{
    public interface ITrendsConfig
    {
        int MaxTrendsNum { get; }
        int MaxUserNameLength { get; }
        bool CircularBufferSupported { get; }
        bool ConditionsSupported { get; }
        bool SharedSamplePeriod { get; }

        //Default sample period value
        int DefaultSPeriodValue { get; }

        //Max Sample Period value
        int MaxSamplePeriodValue { get; }

        //Min Sample Period value
        int MinSamplePeriodValue { get; }

        ITrendEvent TrendEventTemplate { get; }
        IParameters Parameters { get; }
    }
  
}
