/*
 * Answers lease renewal requests for remote plug-ins with renewTime, 20 seconds unless changed;
 * ClientIPlugInWrapper registers it on a plug-in's lease and sets renewTime to zero when disposed,
 * so later renewals add no time.
 */
using System;
using System.Runtime.Remoting.Lifetime;
using System.Diagnostics;

namespace JALBERIO.PlugIns
{
  /// <summary>
  /// Implements lease interface so to lease renewing replay
  /// </summary>

  public class PlugInSponsor : System.MarshalByRefObject,
                               ISponsor
  {
		public TimeSpan renewTime;
		internal static int countToBeFinalized = 0;
    public PlugInSponsor()
    {
      //reload for 20 seconds
      this.renewTime = new TimeSpan(0,0,20);
			countToBeFinalized++;
			System.Diagnostics.Trace.WriteLine("created sponsor for plugIn ("+PlugInSponsor.countToBeFinalized + " active)");
		}
    #region ISponsor implements

    /// <summary>
    /// The lease manager calls this when a sponsored lease is about to expire; the returned span
    /// extends that lease, and zero lets it expire.
    /// </summary>
    public TimeSpan Renewal(ILease lease)
    {
			return this.renewTime;
    }

    public override Object InitializeLifetimeService()
    {

      ILease lease = (ILease)base.InitializeLifetimeService();

      if (lease.CurrentState == LeaseState.Initial)
      {
        lease.InitialLeaseTime = TimeSpan.FromSeconds(60);
      }
      return lease;
    }

    #endregion
    ~PlugInSponsor()
    {
		countToBeFinalized--;
		System.Diagnostics.Trace.WriteLine("finalizing sponsor ("+ + PlugInSponsor.countToBeFinalized + " remaining)");
	  }
  }
}
