/*
 * Exception whose message is the description passed in.
 */
using System;

namespace JALBERIO.FX.Displays
{
  public class DisplayException : Exception
  {
    public DisplayException(string description) : base(description)
    {
    }
  }
}
