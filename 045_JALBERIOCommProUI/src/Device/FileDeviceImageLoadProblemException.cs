/*
 * Exception derived from ApplicationException; both constructors pass their arguments unchanged to
 * the base, and the second also stores the causing exception.
 */
using System;

namespace JALBERIO.CommPro.UI.Device
{
    public class FileDeviceImageLoadProblemException : ApplicationException
    {
        public FileDeviceImageLoadProblemException(string message)
            : base(message)
        {
        }

        public FileDeviceImageLoadProblemException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
