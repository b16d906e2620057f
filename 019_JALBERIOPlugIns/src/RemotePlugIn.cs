/*
 * Base for plug-ins living in another AppDomain: clients subscribe to events by name through
 * reflection, and a short lease makes an unsponsored plug-in expire soon.
 */
using System;
using System.Windows.Forms;
using System.Runtime.Remoting.Lifetime;
using System.Reflection;

namespace JALBERIO.PlugIns
{
  /// <summary>
  /// Base class for remote plug-ins: exposes events by name and image paths
  /// </summary>

  public abstract class RemotePlugIn : MarshalByRefObject
  {
    public abstract string getImagePath(ImageType imageType);
    public virtual void AddEventHandler(string eventName,Delegate handler)
    {
			// GetType returns the concrete subclass, so events declared on derived plug-ins are
			// found; an unknown name throws rather than being ignored.
			Type theType = this.GetType();
      EventInfo eventInfo = theType.GetEvent(eventName);
      if (eventInfo != null)
        eventInfo.AddEventHandler(this,handler);
      else throw new Exception("Error:event " + eventName + " not found... check your wrapper implementation");
    }
    public virtual void RemoveEventHandler(string eventName,Delegate handler)
    {
      EventInfo eventInfo = this.GetType().GetEvent(eventName);
      if (eventInfo != null)
        eventInfo.RemoveEventHandler(this,handler);
      else throw new Exception("Error:event " + eventName + " not found... check your wrapper implementation");
    }

    public override Object InitializeLifetimeService()
    {

      ILease lease = (ILease)base.InitializeLifetimeService();

      if (lease.CurrentState == LeaseState.Initial)
      {
        // Lease settings can only change in the Initial state; each remote call keeps at least two
        // seconds left, and sponsors get two seconds to answer.
        lease.InitialLeaseTime = TimeSpan.FromSeconds(20);
        lease.SponsorshipTimeout = TimeSpan.FromSeconds(2);
        lease.RenewOnCallTime = TimeSpan.FromSeconds(2);
      }
      return lease;
    }    
  }
}
