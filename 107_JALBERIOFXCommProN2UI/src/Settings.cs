/*
 * Holds the network and display options of a session: the auto-scan address range, timeout, retry
 * count, device and point poll rates, and measure system. Timeout and retries are written both to
 * live fields and to cached copies, and when protected mode is on, Clone first copies the cached
 * values back into the live fields. Equals compares the seven option values, which lets an edited
 * clone be tested against the original.
 */
using System;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.Common.UoM;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Every field is a value type or enum, so the shallow MemberwiseClone in Clone yields a fully
    /// independent copy.
    /// </summary>
    [Serializable()]
    public class Settings : ICloneable
    {
        private Int32 _autoScanRangeFrom;
        private Int32 _autoScanRangeTo;
        private NetworkTimeout _timeout;
        private NetworkTimeout _cachedTimeout;
        private Int32 _retries;
        private Int32 _cachedRetries;
        private Int32 _devPollRate;
        private Int32 _pointPollRate;
        private eMeasureSystem _unitOfMeasure;
        private Boolean _resetToDef;
        private Boolean _protectedMode;          

        public Settings()
        {
            _ResetDefaultValues();
        }

        public Boolean ProtectedMode
        {
            get
            {
                return _protectedMode;
            }
            set
            {
                _protectedMode = value;
            }
        }

        public Int32 AutoScanRangeFrom
        {
            get
            {
                return _autoScanRangeFrom;
            }
            set
            {
                _autoScanRangeFrom = value;
            }
        }

        public Int32 AutoScanRangeTo
        {
            get
            {
                return _autoScanRangeTo;
            }
            set
            {
                _autoScanRangeTo = value;
            }
        }

        public NetworkTimeout Timeout
        {
            get
            {
                return _timeout;
            }
            set
            {
                // Writing through this setter also updates _cachedTimeout, which Clone restores
                // from in protected mode; the Retries setter does the same for its own cache.
                _timeout = _cachedTimeout = value;
            }
        }

        public Int32 Retries
        {
            get
            {
                return _retries;
            }
            set
            {
                _retries = _cachedRetries = value;
            }
        }

        public Int32 DevicePollRate
        {
            get
            {
                return _devPollRate;
            }
            set
            {
                _devPollRate = value;
            }
        }

        public Int32 PointPollRate
        {
            get
            {
                return _pointPollRate;
            }
            set
            {
                _pointPollRate = value;
            }
        }

        public eMeasureSystem UnitOfMeasure
        {
            get
            {
                return _unitOfMeasure;
            }
            set
            {
                _unitOfMeasure = value;
            }
        }

        /// <summary>
        /// Setting true restores all defaults, including ProtectedMode back to false, yet the flag
        /// itself stays true because _ResetDefaultValues leaves it alone; setting false only stores
        /// the flag.
        /// </summary>
        public Boolean ResetToDefault
        {
            get
            {
                return _resetToDef;
            }
            set
            {
                _resetToDef = value;

                if (value)
                {
                    _ResetDefaultValues();
                }
            }
        }

        /// <summary>
        /// The cast throws for a non-Settings argument, and a null argument fails on the first
        /// property read. ProtectedMode and ResetToDefault are not compared, so two objects
        /// differing only there are equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            Settings cfg = (Settings)obj;
            Boolean ret = true;

            if (_autoScanRangeFrom != cfg.AutoScanRangeFrom ||
                _autoScanRangeTo != cfg.AutoScanRangeTo ||
                _timeout != cfg.Timeout ||
                _retries != cfg.Retries ||
                _devPollRate != cfg.DevicePollRate ||
                _pointPollRate != cfg.PointPollRate ||
                _unitOfMeasure != cfg.UnitOfMeasure) 
            {
                ret = false;
            }

            return ret;
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        /// <summary>
        /// Clone changes this instance too: in protected mode its live timeout and retries are
        /// overwritten from the caches before copying.
        /// </summary>
        public object Clone()
        {
            Settings cfg = null;

            if (_protectedMode)
            {
                _timeout = _cachedTimeout;
                _retries = _cachedRetries;
            }

            cfg = (Settings)this.MemberwiseClone();

            return cfg;
        }

        /// <summary>
        /// Defaults are scan addresses 1 to 255, Fast timeout, 3 retries, 5000 for both poll rates,
        /// SI units and protected mode off.
        /// </summary>
        private void _ResetDefaultValues()
        {
            _protectedMode = false;
            _autoScanRangeTo = 255;
            _autoScanRangeFrom = 1;
            _timeout = _cachedTimeout = NetworkTimeout.Fast;
            _retries = _cachedRetries = 3;
            _devPollRate = 5000;
            _pointPollRate = 5000;
            _unitOfMeasure = eMeasureSystem.SI;
        }
    }
}
