using System.Diagnostics;

namespace JALBERIO.Utilities.Threading
{
    /// <summary>
    /// Times in seconds with the high-resolution performance counter.
    /// </summary>
    public class HiPerformanceTimer
    {
        private readonly Stopwatch m_stopwatch = new Stopwatch();

        /// <summary>
        /// Starts timing from zero.
        /// </summary>
        public void Start()
        {
            m_stopwatch.Reset();
            m_stopwatch.Start();
        }

        public void Stop()
        {
            m_stopwatch.Stop();
        }

        /// <summary>
        /// Seconds since Start, while the timer runs.
        /// </summary>
        public double ElapsedTime()
        {
            return m_stopwatch.Elapsed.TotalSeconds;
        }

        /// <summary>
        /// Seconds from Start to Stop.
        /// </summary>
        public double Duration
        {
            get { return m_stopwatch.Elapsed.TotalSeconds; }
        }
    }
}
