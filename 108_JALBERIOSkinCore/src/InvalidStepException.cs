/*
 * Exception built from a message alone, with no inner exception passed on.
 */
using System;

namespace JALBERIO.Skin.Core
{
    public class InvalidStepException : Exception
    {
        public InvalidStepException(string message)
            : base(message)
        { }
    }
}
