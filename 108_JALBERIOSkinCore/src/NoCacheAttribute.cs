using System;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Represents the specific property no cached behaviour.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class NoCacheAttribute : Attribute
    {
        private int mExpireInterval;

        /// <summary>
        /// Makes the reference be refreshed every reading.
        /// </summary>
        public NoCacheAttribute()
        { }

        /// <summary>
        /// Makes the reference be refreshed in a expire interval (in milliseconds) only.
        /// </summary>
        /// <param name="expireInterval">The interval in milliseconds.</param>
        public NoCacheAttribute(int expireInterval)
            : this()
        {
            // Intervals shorter than 1000 ms are rejected when the attribute is created. The
            // parameterless form leaves ExpireInterval at 0.
            if (expireInterval >= 1000)
                mExpireInterval = expireInterval;
            else
                throw new ArgumentOutOfRangeException(
                    "expireInterval", expireInterval, "ExpireInterval can't be smaller than 1000");
        }

        public int ExpireInterval { get { return mExpireInterval; } }
    }
}
