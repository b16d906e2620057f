using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.Remoting.Lifetime;
using System.Collections;
using System.Diagnostics;

namespace JALBERIO.PlugIns
{
	/// <summary>
	/// client side wrapper for a remote object, it provide release service on the
	/// MarhByRefObject created when plugin is created.
	/// </summary>
	public class ClientIPlugInWrapper : IPlugIn, IDisposable
	{		
		//note that the MarshalByRefObject does'nt implement IDisposable because
		//this interface has been added by the C#2003 compiler
		protected IPlugIn theRemotePlugIn
		{
			// Stays set after disposal, so members called later still reach the remote object and
			// may throw once its lease has expired.
			get
			{
				return this._theRemotePlugIn;
			}
		}
		//_theRemotePlugIn could not be accessed, not possible to release so the
		//MarshalByRefObject until the object vanishes on server side when lease
		//expires.
		private IPlugIn _theRemotePlugIn;
		//theSponsor has to be shared and not being garbage collected by the same
		//client.
		private PlugInSponsor theLocalSponsor;
		private bool bDisposed = false;
		/// <summary>
		/// Set while Closed listeners run, so a Dispose called from inside a listener is deferred
		/// until all have been notified.
		/// </summary>
		private bool _bFiringClosed = false;
		private bool _bDisposeQueued = false;
		internal static int countActive = 0;
		internal static int countToBeFinalized = 0;
		public ClientIPlugInWrapper(IPlugIn plugIn,PlugInSponsor sponsor)
		{
			ClientIPlugInWrapper.countActive++;
			ClientIPlugInWrapper.countToBeFinalized++;
			// Only a remote proxy is accepted, because lease and sponsor handling need a
			// MarshalByRefObject.
			if (plugIn is MarshalByRefObject)
			{
				Trace.WriteLine("ClientIPlugInWrapper created (" + ClientIPlugInWrapper.countActive + " active)!!");
				this._theRemotePlugIn = plugIn;
				if (sponsor != null) setSponsor(sponsor);
			}
			else throw new Exception("received a local object..I need a MarshalByRefObject");
		}

		~ClientIPlugInWrapper()
		{
			ClientIPlugInWrapper.countToBeFinalized--;
			Trace.WriteLine("finalizing ClientIPlugInWrapper(" + ClientIPlugInWrapper.countToBeFinalized + " remaining)");
			this.Dispose(false);
		}

		public void setSponsor(PlugInSponsor theSponsor)
		{
			// Obtain lifetime service object
			this.theLocalSponsor = theSponsor;
			ILease lease = (ILease)((MarshalByRefObject)this.theRemotePlugIn).GetLifetimeService();
			// A null lease means the remote object has infinite lifetime, so there is nothing to
			// sponsor.
			if (lease != null)
				lease.Register(theSponsor);
			else Trace.WriteLine("Sistemare lease per oggetti con lifetime infinito");
		}

		public bool canClose
		{
			get
			{
				return this.theRemotePlugIn.canClose;
			}
		}
		private EventProxy _closedEventProxy = null;
		private EventHandler _closed;
		public event EventHandler Closed
		{
			add
			{
				_closed += value;
				// The remote subscription is made only for the first local subscriber; later ones
				// share the same proxy.
				if (_closed.GetInvocationList().Length == 1)
				{
					this._closedEventProxy = new EventProxy("Closed",this,this.theRemotePlugIn,new EventHandler(this._remotePlugIn_Closed));
				}
			}
			remove
			{
				// Throws if no handler was ever added, since _closed is then null.
				if (this._closed.GetInvocationList().Length == 1)
				{
					if (this._closedEventProxy != null)
					{
						// The last subscriber leaving drops the remote subscription before the
						// handler is removed.
						this._closedEventProxy.Dispose();
						this._closedEventProxy = null;
					}
				}
				this._closed -= value;
			}
		}

		private void _remotePlugIn_Closed(Object sender,EventArgs args)
		{
			if (this._closed != null)
			{
				this._bFiringClosed = true;
				// Each listener runs separately so one failing handler does not stop the others
				// from being notified.
				Delegate [] invokeList = _closed.GetInvocationList();
				foreach(Delegate del in invokeList)
				{
					try
					{
						del.DynamicInvoke(new Object[]{this,args});
					}
					catch (Exception)
					{
						//we are not notified by plug-ins on the client side, so
						//we could ignore
					}
				}
				this._bFiringClosed = false;
				// Performs a Dispose that a listener requested during the loop.
				if (this._bDisposeQueued)
				{
					this._bDisposeQueued = false;
					this.Dispose();
				}
			}
		}

		public void AddEventHandler(string eventName,Delegate handler)
		{
			this.theRemotePlugIn.AddEventHandler(eventName,handler);    
		}
		public void RemoveEventHandler(string eventName,Delegate handler)
		{
			this.theRemotePlugIn.RemoveEventHandler(eventName,handler);    
		}
		public Form getMainForm()
		{
			return this.theRemotePlugIn.getMainForm();
		}
		public IPlugInInfo plugInType
		{
			get
			{
				return theRemotePlugIn.plugInType;
			}
		}
		public Image getImage(ImageType imageType)
		{
			RemotePlugIn remotePlugIn = this.theRemotePlugIn as RemotePlugIn;
			// Non-RemotePlugIn objects return the image through remoting; otherwise only a path
			// crosses over and the bitmap is loaded locally, which assumes the file is reachable
			// from this process.
			if (remotePlugIn == null) return this.theRemotePlugIn.getImage(imageType);
			string path = remotePlugIn.getImagePath(imageType);
			if (path != null) return new Bitmap(path);
			return null;
		}
		public void Show()
		{
			this.theRemotePlugIn.Show();
		}

		#region IDisposable Members
    public void Dispose()
    {
      if (this._bFiringClosed)
      {
        this._bDisposeQueued = true;
        System.Diagnostics.Trace.WriteLine("PlugIn::Dispose request queued, first we want to notify all Closed listeners");
      }
      else
      {
        this.Dispose(true);
        // Decremented here because SuppressFinalize prevents the finalizer from doing it.
        ClientIPlugInWrapper.countToBeFinalized--;
        System.GC.SuppressFinalize(this);
      }
    }

    protected void Dispose(bool disposing)
    {
      System.Diagnostics.Trace.WriteLine(String.Format("disposing ClientIPlugInWrapper disposing={0}",disposing));
      // Guards against double disposal, e.g. Dispose followed by the finalizer.
      if (bDisposed)
        return;
      bDisposed = true;
      ClientIPlugInWrapper.countActive--;
      try
      {
        // Errors from the remote side, such as an expired lease, are logged so local cleanup
        // continues.
        this.theRemotePlugIn.Dispose();
      }
      catch(Exception e)
      {
        System.Diagnostics.Trace.WriteLine(e.StackTrace);
      }
			try
			{
				//I have to release the sponsor belonging to this object, note that in case
				//of two clientWrapper that were using the same sponsor to extend the lease,
				//this is not the problem because the client side GarbageCollector only
				//puts a request of finalization, so our object is alived until the remote
				//object is alived, otherwise there will be an exception.
				ILease leaseForSponsor = (ILease)this.theLocalSponsor.GetLifetimeService();
				Trace.WriteLine(String.Format("the sponsor still have {0}to live",leaseForSponsor.CurrentLeaseTime));
				// Zeroing the renewal lets the remote lease run out instead of ending the remote
				// object directly.
				this.theLocalSponsor.renewTime = TimeSpan.Zero;
				this.theLocalSponsor = null;
				//we can not destruct the remote object just setting renewTime... and we shouldn't
				//because maybe another client is using the same object, we need however the
				//useless remote object to be "garbage collected" by remote GarbageCollector.
			}
			catch(Exception e)
			{
				System.Diagnostics.Trace.WriteLine(e.StackTrace);
			}
			this.releaseAllEventProxy();
		}
		#endregion

		#region Event handler management
		protected void addEventProxy(string eventName,EventHandler key)
		{
            //create an EventProxy instance which subscribe a public method Event handled
			// by the EventProxy itself to the remote plugIn evet
			if (this.delegate2Proxy == null) this.delegate2Proxy = new Hashtable();
			EventProxy ep = new EventProxy(eventName,this,theRemotePlugIn,key);
			//we use the original client subscriber Event handler delegate as key of an Hastable
			//to get the proxy object and cancel the proxy subscription from remote Event
			this.delegate2Proxy.Add(key,ep);
		}
		protected void removeEventProxy(EventHandler key)
		{
			//retrieve and disable the proxy then remove from the hastable.
			if (this.delegate2Proxy != null)
			{
				// Throws if the key was never added, because the Hashtable returns null for it.
				EventProxy ep = (EventProxy) this.delegate2Proxy[key];
				ep.Dispose(); //cancel subscription from event
				this.delegate2Proxy.Remove(key);
			}
		}
		private void releaseAllEventProxy()
		{
			if (this.delegate2Proxy != null)
			{
				foreach(EventProxy ep in this.delegate2Proxy.Values)
				{
					try
					{
						ep.Dispose();
					}
					catch(System.Exception)
					{
						//libero le altre anche se c'è stato un problema
					}
				}
				this.delegate2Proxy.Clear();
				this.delegate2Proxy = null;
			}							
			if (this._closedEventProxy != null)
			{
				try
				{
					this._closedEventProxy.Dispose();
				}
				catch(System.Exception e)
				{
					System.Diagnostics.Trace.WriteLine(e.StackTrace);
				}
				this._closedEventProxy = null;
			}
		}

		private Hashtable delegate2Proxy;
		#endregion
  }
}
