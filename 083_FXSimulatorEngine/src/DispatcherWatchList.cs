using System;
using JALBERIO.Common.Collections;
using JALBERIO.FX;
using System.Threading;
using FXSimulatorEngine;
namespace FXSimulatorEngine
{
	/// <summary>
	/// Keeps the simulated outputs to be watched; Add, AddInstantWatch and Remove take wlReadMtx
	/// around each change of the list.
	/// </summary>
	public class DispatcherWatchList:SyncronizedCollection
	{
		public Mutex wlReadMtx = new Mutex();
		bool mbChanged=false;
		#region Private/Internal/Protected methods

		/// <summary>
		/// The caller must already hold wlReadMtx; the match is by reference on OutputObj, and null
		/// means not found.
		/// </summary>
		internal  WatchEntry GetItem(Outputbase oe)
		{
			// we do not need to synch here because synch is done at the upper level
			for (int i = 0; i < base.Count; i++)
			{
				// we compare only references here
				if (((WatchEntry)(base.InnerList[i])).OutputObj == oe)
					return (WatchEntry)(base.InnerList[i]);
			}

			return null;
		}
		/// <summary>
		/// Called with wlReadMtx already held by Add; the match is by reference on SimOutput.
		/// </summary>
		private  WatchEntry GetItem(JALBERIO.FX.ISimulableOutput oe)
		{
			// we do not need to synch here because synch is done at the upper level
			for (int i = 0; i < base.Count; i++)
			{
				// we compare only references here
				if (((WatchEntry)(base.InnerList[i])).SimOutput == oe)
					return (WatchEntry)(base.InnerList[i]);
			}

			return null;
		}
		#endregion
		#region Public properties
		public bool Changed
		{
			get{return mbChanged;}
			set{mbChanged=value;}
		}
		#endregion 
		#region public methods
		/// <summary>
		/// The same output object is added only once; a second Add leaves the list and Changed as
		/// they were.
		/// </summary>
		public  void Add(JALBERIO.FX.ISimulableOutput SimlOutput)
		{
			//Safety first!		
			wlReadMtx.WaitOne();
			// first we need to make sure that this list did not already add it
			if (GetItem(SimlOutput) == null)
			{
				base.InnerList.Add(new WatchEntry(SimlOutput, eListEntryState.Dispatchable));
				mbChanged=true;
			}
			wlReadMtx.ReleaseMutex();
		}
		/// <summary>
		/// No duplicate check here, so the same output can sit in the list more than once;
		/// inserting at index 0 puts it ahead of all other entries.
		/// </summary>
		public  void AddInstantWatch(JALBERIO.FX.ISimulableOutput SimlOutput)
		{
			//Safety first!		
			wlReadMtx.WaitOne();
			// do not filter here
			base.InnerList.Insert(0, new WatchEntry(SimlOutput, eListEntryState.DispatchableSAS));
			mbChanged=true;
			wlReadMtx.ReleaseMutex();
		}
		/// <summary>
		/// This does not take wlReadMtx, so the caller must hold it.
		/// </summary>
		public void ClearThis(  WatchEntry item)
		{
			base.InnerList.Remove(item);
		}

		/// <summary>
		/// Entries are matched by firmware context rather than by reference, and only the first
		/// match is flagged Removable, not deleted. Changed is set even when nothing matched.
		/// </summary>
		public void Remove(JALBERIO.FX.ISimulableOutput SimOut)
		{
			//Safety first!		
			wlReadMtx.WaitOne();
			FWVariableDesc SimFwCtx;

			foreach (WatchEntry we in this.InnerList)
			{
				SimFwCtx = ((WatchEntry)we).SimOutput.GetFWContext() as FWVariableDesc;
				if (SimFwCtx!=null)
				{
					if (SimFwCtx.CompareTo(SimOut.GetFWContext()) == 0)
					{
						((WatchEntry)we).State = eListEntryState.Removable;
						break;
					}
				}
				
			}
			mbChanged=true;
			wlReadMtx.ReleaseMutex();

		}
		#endregion 
	}
}
