/*
 * Holds one source-target link so it can be undone and redone: Break removes the target from the
 * source's list and clears its back-reference, while Restore relinks both sides.
 */
using System;
using JALBERIO.Common.Utilities;

using JALBERIO.Common.Items;

namespace JALBERIO.FX.Common
{
  public class Connection
  {
    private ISource m_oSource;
    private ITarget m_oTarget;
    
    public Connection( ISource oSource , ITarget oTarget )
    {
        m_oSource = oSource;
      m_oTarget = oTarget;
    }

    public ISource Source
    {
      get { return m_oSource; }
    }
    public ITarget Target
    {
      get { return m_oTarget; }
    }
    
    /// <summary>
    /// Both fields are kept after breaking, which is what lets Restore relink later.
    /// </summary>
    public void Break()
    {
      m_oSource.Targets.Remove( m_oTarget );
      m_oTarget.Source = null;
    }
    public void Restore()
    {
      // Each side is checked first, so calling Restore twice never adds the target to the list
      // twice.
      if( m_oSource.Targets.Contains( m_oTarget ) == false )
      {
        m_oSource.Targets.Add( m_oTarget );
      }
    
      if( m_oTarget.Source != m_oSource )
      {
        m_oTarget.Source = m_oSource;
      }
    }
  }
}
