using System;

/* the class in here represents exceptions that may be thrown by this assembly code*/

namespace JALBERIO.Network.LON.LoomWrapper
{
    /// <summary>
    /// Derives from ApplicationException so callers can catch it apart from system exceptions; only
    /// the message is carried.
    /// </summary>
    public class JALBERIOLoomException :ApplicationException
    {
        /// <summary>
        /// instantiates a JALBERIOLoomException
        /// </summary>
        /// <param name="message">message to be stored in the exception</param>
        public JALBERIOLoomException(string message)
            : base(message)
        {
        }
    }//end JALBERIOLoomException
}
