/*
 * Keeps the two listeners given at construction and exposes them through getter-only properties,
 * so the pair stays fixed for the object's life.
 */
namespace JALBERIO.Common.AsynchEngine
{
    /// <summary>
    /// The progress and result listeners handed to an asynchronous long operation.
    /// </summary>
    public class LongOperationObserver : ILongOperationObserver
    {
        private LongOperationProgressUpdate _progressListener;
        private AsynchRequestEvent _resultListener;

        /// <summary>
        /// Neither argument is checked, so a null listener is stored and returned as given.
        /// </summary>
        public LongOperationObserver(LongOperationProgressUpdate progressListener, AsynchRequestEvent resultListener)
        {
            _progressListener = progressListener;
            _resultListener = resultListener;
        }

        public LongOperationProgressUpdate progressListener
        {
            get { return _progressListener; }
        }

        public AsynchRequestEvent resultListener
        {
            get { return _resultListener; }
        }
    }
}
