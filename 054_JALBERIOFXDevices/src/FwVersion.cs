/*
 * Holds a firmware code and its version string, both fixed at construction and read through
 * get-only properties.
 */
using System;

namespace JALBERIO.FX.Devices
{
  internal class FwVersion : JALBERIO.Common.Devices.IFwVersion
  {
    private String m_Code;
    private String m_Version;


    public FwVersion( String code, String oVersion )
    {
      m_Code         = code;
      m_Version      = oVersion ;
    }
    
    public String Code
    {
      get{ return m_Code; }
    }

    public String Version
    {
      get { return m_Version; }
    }
  }
}
