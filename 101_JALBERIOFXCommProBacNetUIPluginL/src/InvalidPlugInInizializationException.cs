/*
 * Declares an ApplicationException subtype whose two constructors only pass a message, and
 * optionally an inner exception, to the base class.
 */
using System;

namespace JALBERIO.FXCommProBacNet.UI.PluginLoader
{
    public  class InvalidPlugInInizializationException : ApplicationException 
    {
        public InvalidPlugInInizializationException (string message) : base (message)
        {
        }

        /// <summary>
        /// Keeps the causing exception reachable through InnerException.
        /// </summary>
        public InvalidPlugInInizializationException(string message, Exception innerException) : base (message,innerException)
        {
        }
    }
}
