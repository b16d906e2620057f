using System;

namespace ApdConverter
{
    /// <summary>
    /// The old apd file could not be converted or the converted file could not be saved.
    /// </summary>
    public class ApdConversionException : ApplicationException
    {
        public ApdConversionException(string message)
            : base(message)
        {
        }
    }
}
