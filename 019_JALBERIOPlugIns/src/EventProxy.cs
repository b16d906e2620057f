using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.Remoting.Lifetime;

namespace JALBERIO.PlugIns
{
	/// <summary>
	/// We need to retransmit the event from plugin to client application.
	/// For this reason was introduced an EventProxy bond to remote MarshalByRefObject
	/// and a local public EventHandler...
	/// When the event is fired on the remote object, it activated the EventHandler on
	/// this object so that a private delegate (see my client... class) is fired.
	/// 
	/// This design was required because the event is not defined with the interface
	/// IPlugin and also the event is not directly bound to client application.
	/// 
	/// What does this class?
	/// Mainly it's a bridge client<->plugin, a proxy of an Event defined in an object
	/// belonging to another application.
	/// </summary>
	public class EventProxy : MarshalByRefObject,
														IDisposable,
														ISponsor
	{
		private bool bDisposed = false;
		private IPlugIn theRemotePlugIn = null;
		private IPlugIn theLocalPlugIn = null;
		private EventHandler privDelegate = null;
		private EventHandler publicDelegate = null;
		private string eventName = "";
		private TimeSpan renewTime;
		internal static int countActive = 0;
		internal static int countToBeFinalized = 0;
		public EventProxy(string eventName,IPlugIn localPlugIn,IPlugIn remotePlugIn,EventHandler privDelegate)
		{
			this.theRemotePlugIn = remotePlugIn;
			this.theLocalPlugIn = localPlugIn;
			this.privDelegate = privDelegate;
			this.eventName = eventName;
			// The proxy's own method is what the remote object calls, so the remote side holds a
			// reference to this proxy, not to the client.
			this.publicDelegate = new EventHandler(this.eventHandler);
			this.renewTime = new TimeSpan(0,0,20);
			// A failed subscription is only traced, so the proxy can exist without being attached.
			callByName(remotePlugIn,eventName,true,this.publicDelegate);
			EventProxy.countActive++;
			EventProxy.countToBeFinalized++;
			Trace.WriteLine("Created EventProxy (" + EventProxy.countActive + " active instances) for event " 
										+ eventName + " on remote plugIn " + remotePlugIn);			
		}

		public override Object InitializeLifetimeService()
    {
      ILease lease = (ILease)base.InitializeLifetimeService();
      if (lease.CurrentState == LeaseState.Initial)
      {
        lease.InitialLeaseTime = TimeSpan.FromSeconds(60);
				// A sponsor gets 2 seconds to answer, and each incoming call keeps at least 2
				// seconds on the lease.
				lease.SponsorshipTimeout = TimeSpan.FromSeconds(2);
        lease.RenewOnCallTime = TimeSpan.FromSeconds(2);
        //register as sponsor
        lease.Register(this);
      }
      return lease;
    }
  
    public TimeSpan Renewal(ILease lease)
    {
			return this.renewTime;
    }

		
		public void eventHandler(Object source,EventArgs e)
		{
			if (this.privDelegate != null)
				this.privDelegate(this.theLocalPlugIn,e);
		}

		#region IDisposable Members
		protected void Dispose(bool bDispose)
		{
			if (bDisposed) return;
			bDisposed = true;
			try
			{
				EventProxy.countActive--;
				Trace.WriteLine("Disposing (" + bDispose + ", rem " + EventProxy.countActive + 
					") EventProxy for event " + 
					this.eventName + " on remote plugIn " + this.theRemotePlugIn);			
				// Unsubscribes from the remote event only once; all references are cleared in
				// finally even if the remote object is gone.
				if ((this.theRemotePlugIn != null) && (this.publicDelegate != null))
					this.callByName(this.theRemotePlugIn,eventName,false,this.publicDelegate);
			}
			catch(System.Runtime.Remoting.RemotingException)
			{
				//if event proxies are EveneHandler of remote plug-in events,
				//they will be cancelled by plug-in dispose methos
				//we get the exception and stop using them.
			}
    finally
    {
      this.publicDelegate = null;
      this.theLocalPlugIn = null;
      this.theRemotePlugIn = null;
      this.privDelegate = null;
      this.renewTime = TimeSpan.Zero;
    }
		}
    private void callByName(IPlugIn plugIn,string eventName,bool bAdd,Delegate handler)
		{
			try
			{
				if (bAdd)
					plugIn.AddEventHandler(eventName,handler);
				else
					plugIn.RemoveEventHandler(eventName,handler);
			}
			catch(System.Exception ex)
			{
				System.Diagnostics.Trace.WriteLine("ex" + ex.Message);
			}
		}
		public void Dispose()
		{
			this.Dispose(true);
			EventProxy.countToBeFinalized--;
			System.GC.SuppressFinalize(this);
		}
		#endregion
    ~EventProxy()
    {
			// Runs during finalization; the remote unsubscribe may fail there and is caught.
			this.Dispose(false);
			EventProxy.countToBeFinalized--;
	  }
  }
}
