/*
 * A firmware version given as a code string and a version string.
 */
using System;

namespace JALBERIO.Common.Devices
{
  public interface IFwVersion
  {
    String Code
    {
      get;
    }

    String Version
    {
      get;
    }
  }
}
