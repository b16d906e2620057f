/*
 * Base exception for the N2 profile code, carrying only a message text.
 */
using System;
namespace JALBERIO.FX.Profiles.N2
{
    public class N2Exception : Exception
    {
        public N2Exception(string message) : base(message) { }
    }
}
