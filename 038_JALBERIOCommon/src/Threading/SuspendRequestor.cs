using System.Threading;

namespace JALBERIO.Common.Threading
{
    /// <summary>
    /// Parks a worker thread until another thread asks it to go on. A Resume that comes while the
    /// worker is not parked is kept, so its next Suspend returns at once and no request is lost.
    /// </summary>
    public class SuspendRequestor
    {
        private AutoResetEvent _resumeRequested = new AutoResetEvent(false);

        /// <summary>
        /// Blocks the calling thread until Resume is called.
        /// </summary>
        public void Suspend()
        {
            _resumeRequested.WaitOne();
        }

        public void Resume()
        {
            _resumeRequested.Set();
        }
    }
}
