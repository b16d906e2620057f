/*
 * N2 exception, a message-only subtype of NetworkProfileException.
 */
using System;

namespace JALBERIO.Common.Exceptions
{
    public class N2Exception:NetworkProfileException
    {
        public N2Exception(String msg) : base(msg) 
        {       
        }        
    }
}
