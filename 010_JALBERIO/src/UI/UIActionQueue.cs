using System;
using System.Collections;

/// <summary>
/// Provide thread safe event queue mechanism on background thread. This class handles threads switch
/// among a background and a main (UI) thread. The main thread has to check if the queue
/// is not empty and execute all the actions inside. The background thread has to 
/// store a GenericHandler, a sender and an argument object in the queue, in order for the method to be executed 
/// from the main (UI thread). This mean, that calls can be done with only two pointer, the method to call and
/// a parameter: in case of method with more parameters, a more complex argument can be used, or an encapsulating
/// object can be passed. This class was made to do deferred callback from the Lonworks IO threads to the main UI thread.
/// 
/// PROBLEMS
/// - no way to pass more parameters to method (sender and arg is already two) 
/// - thread safe only through Enqueue (handler, sender, args) and ExecuteAllUIAction
/// </summary>
namespace JALBERIO.UI
{
	
	// this class represent an Action that could be done
	internal class UIAction
	{
		public GenericHandler handler;
		public object sender;
		public object args;
		
		public UIAction (GenericHandler handler, object sender, object args)
		{
			this.handler = handler;
			this.sender = sender;
			this.args = args;
		}
	}
	
	/// <summary>
	/// This queue has to be controller perdiodically by a UI call (usually a timer), and to be executed
	/// from the main UI thread
	/// </summary>
	public class UIActionsQueue : Queue
	{
		/// <summary>
		/// Method to be called from the IO thread (another thread other than the main UI thread)
		/// </summary>
		/// <param name="handler">delegate to be called</param>
		/// <param name="sender">object calling delegate</param>
		/// <param name="args">parameter for the call</param>
		public void Enqueue (GenericHandler handler, object sender, object args)
		{
			UIAction action = new UIAction (handler, sender, args);
			// Only UIAction items may enter the queue; anything added through the base Enqueue
			// makes the cast in Dequeue throw.
			lock (SyncRoot)
			{
				base.Enqueue (action);
			}
		}

		/// <summary>
		/// Call from main thread - returns null when empty 
		/// </summary>
		/// <returns></returns>
		private UIAction Dequeue()
		{
			object ret;
			try
			{
				// An empty Queue throws InvalidOperationException, which becomes null here to end
				// the drain loop.
				lock (SyncRoot)
				{
					ret = base.Dequeue ();
				}
			}
			catch (System.InvalidOperationException)
			{
				ret = null;
			}
			return (UIAction)ret;
		}
		
		/// <summary>
		/// Call this method from the UI Thread
		/// </summary>
		/// <returns></returns>
		public bool ExecuteAllUIAction()
		{
			UIAction action;
			
			int nAction = 0;
			do
			{
				action = Dequeue();
				if (action != null)
				{
					// Actions run in the order they were queued; an exception from a handler ends
					// the pass and leaves later actions queued.
					action.handler (action.sender, action.args);
					nAction++;
				}
			} while (action != null);
			// True when at least one action ran; false for an empty queue.
			return (nAction != 0);
		}
	}
}
