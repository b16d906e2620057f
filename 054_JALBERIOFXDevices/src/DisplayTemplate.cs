/*
 * Holds the fixed description of one display template. Every value is set once in the constructor
 * and read back through get-only properties, so an instance never changes after it is created. The
 * [Serializable] attribute lets .NET serialization copy all of its private fields.
 */
using System;
using JALBERIO.Common.Devices;
namespace JALBERIO.FX.Devices
{
  [Serializable]
  public class DisplayTemplate : IDisplayTemplate
  {
    private String m_name ;
    private String m_fwVersion ;
    private eFXDisplayMode m_Mode ;
    private Boolean m_SupportsEventHistory;
    private Boolean m_SupportsModemConfiguration;
    private int    m_EESize;
    private String m_DBVersion ;
    private Boolean m_Mandatory;
    
    /// <summary>
    /// Arguments are stored as given, with no checks, so null strings or a negative eeSize pass
    /// through unchanged; supportsModemConfig is what IsModemSupported later returns.
    /// </summary>
    public DisplayTemplate( String name, String fwVersion, eFXDisplayMode mode, Boolean supportsEventHistory, Boolean supportsModemConfig, int eeSize, String dbVersion, Boolean mandatory )
    {
      m_name = name;
      m_fwVersion = fwVersion;
      m_Mode = mode;
      m_SupportsEventHistory = supportsEventHistory;
      m_DBVersion = dbVersion; 
      m_EESize = eeSize;
      m_Mandatory = mandatory;
      m_SupportsModemConfiguration = supportsModemConfig;
    }

    public String FWversion
    {
      get { return m_fwVersion; }
    }

    public eFXDisplayMode Mode
    {
      get { return m_Mode; }
    }

    public String Name
    {
      get { return m_name; }
    }

    public String DBVersion
    {
      get { return m_DBVersion;}
    }

    public int EESize
    {
      get { return m_EESize; }
    }

    public Boolean IsEventHistorySupported
    {
      get { return m_SupportsEventHistory; }
    }
    
    public Boolean Mandatory
    {
      get { return m_Mandatory; }
    }
    
    public Boolean IsModemSupported
    {
      get { return m_SupportsModemConfiguration; }
    }

  }
}
