using System;

using JALBERIO.Common.Events;
using JALBERIO.Common.Services;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;


/// <summary>
/// This class is used by applications to get device specific trends configuration data such as maximum ammount of
/// trends which can be created for the device.
/// </summary>
internal class TrendsConfig: ITrendsConfig {
    #region Constants

    /// <summary>
    /// This is fixed for every device, regardless of the constructor arguments.
    /// </summary>
    private const int MAX_USR_NAME_LEN = 30;
    private const int SMPL_PERIOD_DEF_VAL = 1;
    private const string SAMPLE_PERIOD_KEY = "01";

    #endregion Constants


    #region Private members

    /// <summary>
    /// This is -1 until the constructor runs. The constructor always overwrites it, so the value
    /// seen by callers is whatever the caller passed, including zero or negative values.
    /// </summary>
    private int _maxTrendsNum = -1;
    private bool _circBufferSupp;
    private bool _condsSupp;
    private bool _sharedSPeriod;
    private IParameters _trendsParams;
    private ITrendEvent _trendEvent;

    #endregion Private members


    #region Construction and Destruction

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="nMaxTrendsNum">The maximum ammount of trends which can be created for the device.</param>
    /// <param name="bIsCircBufferSupported">Flag which indicates whether device supports circular buffer type of trends.</param>
    /// <param name="bIsConditionsSupported">Flag which indicates whether device supports conditions in trends.</param>
    /// <param name="bIsSharedSPeriod">Flag which indicates whether device supports shared sample period for all trends.</param>
    /// <param name="oParameters">Parameters collection.</param>
    /// <param name="oTrendEvent">Template for trend event.</param>
    internal TrendsConfig(int nMaxTrendsNum, bool bIsCircBufferSupported, bool bIsConditionsSupported, bool bIsSharedSPeriod, IParameters oParameters, ITrendEvent oTrendEvent) {
        _maxTrendsNum = nMaxTrendsNum;
        _circBufferSupp = bIsCircBufferSupported;
        _condsSupp = bIsConditionsSupported;
        _sharedSPeriod = bIsSharedSPeriod;
        // The collection is held by reference, so later changes to it are reflected in the min and
        // max sample period values.
        _trendsParams = oParameters;
        _trendEvent = oTrendEvent;
    }

    #endregion Construction and Destruction


    #region ITrendsConfig Members

    /// <summary>
    /// Gets the maximum ammount of trends which can be created for the device.
    /// </summary>
    public int MaxTrendsNum {
        get { return _maxTrendsNum; }
    }

    /// <summary>
    /// Gets the maximum length of user name for trend.
    /// </summary>
    public int MaxUserNameLength {
        get { return MAX_USR_NAME_LEN; }
    }

    /// <summary>
    /// Gets a flag which indicates whether device supports circular buffer type of trends.
    /// </summary>
    public bool CircularBufferSupported {
        get { return _circBufferSupp; }
    }

    /// <summary>
    /// Gets a flag which indicates whether device supports conditions in trends.
    /// </summary>
    public bool ConditionsSupported {
        get { return _condsSupp; }
    }

    /// <summary>
    /// Gets a flag which indicates whether device supports shared sample period for all trends.
    /// </summary>
    public bool SharedSamplePeriod {
        get { return _sharedSPeriod; }
    }

    /// <summary>
    /// Gets the default trend sample period value.
    /// </summary>
    public int DefaultSPeriodValue {
        get { return SMPL_PERIOD_DEF_VAL; }
    }

    /// <summary>
    /// Gets the maximum trend sample period value.
    /// </summary>
    public int MaxSamplePeriodValue {
        get {
            foreach(IParameter oParameter in _trendsParams) {
                // Key matching is an ordinal string comparison against SAMPLE_PERIOD_KEY. The
                // collection is scanned again on every property read, so nothing is cached.
                if(oParameter.Key == SAMPLE_PERIOD_KEY) {
                    INumericType oNumType = oParameter.Type as INumericType;

                    // Only the first parameter whose key matches is read. If that parameter's type
                    // is not an INumericType, the cast yields null and this line throws
                    // NullReferenceException.
                    return (int)oNumType.Max.ToNumeric();
                }
            }

            // A collection with no sample period parameter gives -1, so callers must treat a
            // negative value as "range unknown" rather than as a real maximum.
            return -1;
        }
    }

    /// <summary>
    /// Gets the minimum trend sample period value.
    /// </summary>
    public int MinSamplePeriodValue {
        get {
            foreach(IParameter oParameter in _trendsParams) {
                if(oParameter.Key == SAMPLE_PERIOD_KEY) {
                    INumericType oNumType = oParameter.Type as INumericType;

                    // This has the same first-match rule and the same null cast risk as
                    // MaxSamplePeriodValue. The numeric minimum is truncated to int, so a
                    // fractional minimum such as 0.5 comes back as 0.
                    return (int)oNumType.Min.ToNumeric();
                }
            }

            // This returns -1 when no sample period parameter exists, matching the maximum's
            // sentinel.
            return -1;
        }
    }

    /// <summary>
    /// Gets the template for trend event.
    /// </summary>
    public ITrendEvent TrendEventTemplate { get { return _trendEvent; } }

    /// <summary>
    /// Gets the parameters collection.
    /// </summary>
    public IParameters Parameters { get { return _trendsParams; } }

    #endregion ITrendsConfig Members
}
