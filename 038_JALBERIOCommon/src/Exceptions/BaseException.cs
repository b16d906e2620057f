/*
 * Root exception for the library; every message gets the prefix "JALBERIO Exception:" and a
 * newline.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class BaseException : Exception
    {        
        public BaseException(String msg)
            : base("JALBERIO Exception:\n" + msg) { }
    }
 
}
