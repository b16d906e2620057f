/*
 * Declares an ApplicationException subclass whose constructors pass a message, and optionally an
 * inner cause, straight to the base.
 */
using System;

namespace JALBERIO.FXCommProN2.Plugin
{
    public class IN2PluginException : ApplicationException
    {
        public IN2PluginException(string message) : base(message)
        {
        }

        public IN2PluginException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
