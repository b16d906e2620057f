using System;
using System.Collections;
using System.Reflection;
using System.Windows.Forms;
using System.Diagnostics;

namespace JALBERIO.UI
{
	/// <summary>
	/// Allow execution of thread safe UI call, with three mode of operation:
	/// <UL>
	///		<li>CalledFromOutside -> the UI thread run in a independent thread<br />
	///		(for example a thread attending a network interface) request that <br />
	///		the method, will be invoked from the UI thread
	///		should be executed from UI thread. In this case, the addRequest()
	///		method will store the request in a temporary queue returning false, 
	///		and will be up to the UI thread to call executeAllQueuedAction to execute
	///		all requests. The user of the class will do aquisition from an independet
	///		thread, and polling from a UI thread with a timer.
	///		<li>Invoke -> requests and executions are done in the thread which calls
	///		the method, and use the "Invoke" mechanism to do the call from with the
	///		UI thread. In this case, addRequest() will not return until the request
	///		has been executed; executeAllQueuedAction() will be useless
	///		<li>InternalTimer -> addRequest and timer are on the same thread and
	///		the addRequest() queues the call; executeAllQueuedAction() has to
	///		be called periodically from the same thread (can be an interanl timer)
	/// </UL>
	/// </summary>
	public class UIInvoker
	{
		public enum Mode
		{
			CalledFromOutside = 0,
			Invoke = 1,
			InternalTimer = 2,
		}

		private Queue _queue;
		private Control _targetCtrl;
		private Mode _mode;
	
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="targetCtrl">the controller which owns the UI thread</param>
		public UIInvoker(Control targetCtrl)
		{
			_targetCtrl = targetCtrl;	
			// The default mode needs no queue, so _queue stays null until mode is set to a queued
			// mode.
			_mode = Mode.Invoke;
		}

		public Mode mode
		{
			get
			{
				return _mode;
			}
			set
			{
				_mode = value;
				// Each assignment of a queued mode creates a fresh queue, so requests still
				// pending in the old one are dropped.
				if (_mode != Mode.Invoke)
					_queue = new Queue();
			}
		}

		/// <summary>
		/// Add a request to be executed. The execution can be direct or deferred
		/// according to the mode.
		/// </summary>
		/// <param name="target">object which contains the method to invoke</param>
		/// <param name="methodName">name of the method to invoke
		///  	(name has to be unique in the object hierarchy - overload not supported)
		///  </param>
		/// <param name="args">argument tor the method invocation</param>
		public void addRequest (object target, string methodName, params object[] args)
		{
			// The runtime type of target is searched, and overloads are rejected.
			MethodInfo mi = _searchMethod (target.GetType(), methodName);
			if (mi == null)
				throw new ArgumentException ("check you call, the methodName has "
					+ "to be unique in the target object (no overload supported");
			
			UICallRequest req = new UICallRequest (target, mi, args);
			_handleRequest (req);
		}

		/// <summary>
		/// add a request to execute the MethodInvoker
		/// </summary>
		/// <param name="del">delegate </param>
		public void addRequest (MethodInvoker del)
		{
			UICallRequest req = new UICallRequest (del.Target, del.Method, null);
			_handleRequest (req);
		}

		/// <summary>
		/// Method to be called to execute all the method which has been
		/// queued by the addRequest in the Deferred mode.
		/// Problem: this method has to be call from the thread which created the Control
		/// at the ctor otherwise we can't check if "InvokeRequest" 
		/// </summary>
		/// <returns></returns>
		public bool executeAllQueuedAction ()
		{
			// The assert is gone in release builds, so a call from another thread would then run
			// queued UI code off the UI thread.
			Debug.Assert (! _targetCtrl.InvokeRequired, 
				"executeAllQueuedAction has to be called from the thread owning targetCtrl otherwise is useless");
			
			// execute all pending call
			UICallRequest req = null;
			// Requests are taken one at a time under the lock, so ones added during this pass also
			// run in it; an exception from a request ends the pass and leaves the rest queued.
			do
			{
				req = _dequeueRequest();
				if (req != null)
					req.execute();
			} while (req != null);
			
			return true;
		}
	
		private MethodInfo _searchMethod (Type type, string methodName)
		{
			MethodInfo mi = null;

			BindingFlags bf = BindingFlags.Default | BindingFlags.NonPublic
				| BindingFlags.FlattenHierarchy | BindingFlags.Instance | BindingFlags.Public | BindingFlags.Static;
			// A base class's private methods are not found through a derived type, even with
			// FlattenHierarchy, so each base type is searched in turn.
			while (type != null && mi == null)
			{
				mi = type.GetMethod (methodName, bf);
				if (mi == null)
					type = type.BaseType;
			}
			
			return mi;
		}
		
		private void _handleRequest (UICallRequest uiReq)
		{
			switch (_mode)
			{
				case Mode.CalledFromOutside:
				case Mode.InternalTimer:
					_queueRequest (uiReq);
					break;
				case Mode.Invoke:
					// Control.Invoke blocks the caller until the UI thread has run the request,
					// and an exception from it comes back to the caller.
					_targetCtrl.Invoke (new MethodInvoker (uiReq.execute));
					break;
				default:
					throw new ArgumentException ("unhandle mode received");
			}
		}

		private void _queueRequest (UICallRequest req)
		{
			// The producing thread and the UI thread share the queue, so both take this lock.
			lock (this)
			{
				_queue.Enqueue (req);
			}
		}
		
		private UICallRequest _dequeueRequest()
		{
			UICallRequest uiReq = null;
			
			lock (this)
			{
				if (_queue.Count > 0)
				{
					uiReq = (UICallRequest) _queue.Dequeue();
				}
			}
			
			return uiReq;
		}
	}

	/// <summary>
	/// represent a delayed request for a UI call
	/// </summary>
	internal class UICallRequest
	{
		private object _target;
		private MethodInfo _mi;
		private object[] _args;
		
		public UICallRequest (object target, MethodInfo mi, params object[] args)
		{
			_target = target;
			_mi = mi;
			_args = args;
		}	
		public void execute ()
		{
			_mi.Invoke (_target, _args);
		}
	}
}
