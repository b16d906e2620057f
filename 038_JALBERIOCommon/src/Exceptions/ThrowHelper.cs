/*
 * Static class holding ThrowFXException, which takes an exception-argument value and an
 * exception-resource value.
 */
namespace JALBERIO.Common.Exceptions
{
    public static class ThrowHelper
    {
        #region Throw Helper exception

        public static void ThrowFXException(eFXExceptionArgument exceptionArg, eFXExceptionResource exceptionResource)
        {
        }

        #endregion
    }
}
