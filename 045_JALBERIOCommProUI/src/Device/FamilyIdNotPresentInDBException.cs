/*
 * Exception derived from ApplicationException that carries a message; its second constructor also
 * keeps the underlying exception as InnerException.
 */
using System;

namespace JALBERIO.CommPro.UI.Device
{
    public class FamilyIdNotPresentInDBException : ApplicationException
    {
        public FamilyIdNotPresentInDBException(string message)
            : base(message)
        {
        }

        public FamilyIdNotPresentInDBException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
