/*
 * Keeps conditions by name and refreshes them against one shared DataProxy, reporting whether any
 * condition's signaled state changed. Each refresh is wrapped in BeginRefresh and EndRefresh, both
 * raised with a null sender. A refresh stops at the first condition whose read fails and copies
 * that condition's exception into InvalidException. Channel is passed to every condition's
 * Refresh.
 */
using System;
using System.Collections;

namespace JALBERIO.Skin.Core
{
	public class ConditionStore
	{
		private Hashtable mTable = new Hashtable();
		private DataProxy mChannel;
		private EventHandler mBeginRefresh;
		private EventHandler mEndRefresh;
		private Exception mInvalidException;

		internal event EventHandler BeginRefresh
		{
			add {mBeginRefresh = (EventHandler)Delegate.Combine(mBeginRefresh, value);}
			remove {mBeginRefresh = (EventHandler)Delegate.Remove(mBeginRefresh, value);}
		}

		internal event EventHandler EndRefresh
		{
			add {mEndRefresh = (EventHandler)Delegate.Combine(mEndRefresh, value);}
			remove {mEndRefresh = (EventHandler)Delegate.Remove(mEndRefresh, value);}
		}

		public DataProxy Channel
		{
			get {return mChannel;}
			set {mChannel = value;}
		}

		/// <summary>
		/// A second condition with a name already present is ignored, and the first one is kept.
		/// </summary>
		public void Add (Condition condition)
		{
			if (!mTable.ContainsKey(condition.Name))
			{
				mTable.Add(condition.Name, condition);
			}
		}

		/// <summary>
		/// Returns null for an unknown name, as Hashtable indexing does.
		/// </summary>
		public Condition FromName (string name)
		{
			Condition condition = (Condition)mTable[name];

			return condition;
		}

		public bool Refresh (string reference)
		{
			if (mBeginRefresh != null)
			{
				mBeginRefresh(null, EventArgs.Empty);
			}
			bool refreshed = false;
			mInvalidException = null;

			// Hashtable order is not defined, so which conditions get refreshed before a failing
			// one is not fixed.
			foreach (DictionaryEntry item in mTable)
			{
				Condition condition = (Condition)item.Value;
				if (condition.UseReference(reference))
				{
					bool signaled = condition.Signaled;
					condition.Refresh(Channel, reference);
					if (condition.Invalid)
					{
						mInvalidException = condition.InvalidException;
						break;
					}
					// This reports a flip of Signaled, not whether a read happened; a condition
					// that is true before and after leaves refreshed false.
					if (signaled != condition.Signaled)
					{
						refreshed = true;
					}
				}
			}
			if (mEndRefresh != null)
			{
				mEndRefresh(null, EventArgs.Empty);
			}
			return refreshed;
		}

		public bool Refresh ()
		{
			if (mBeginRefresh != null)
			{
				mBeginRefresh(null, EventArgs.Empty);
			}
			bool refreshed = false;
			mInvalidException = null;
			
			foreach (DictionaryEntry item in mTable)
			{
				Condition condition = (Condition)item.Value;
				bool signaled = condition.Signaled;
				condition.Refresh(Channel);
				if (condition.Invalid)
				{
					mInvalidException = condition.InvalidException;
					break;
				}
				if (signaled != condition.Signaled)
				{
					refreshed = true;
				}
			}

			if (mEndRefresh != null)
			{
				mEndRefresh(null, EventArgs.Empty);
			}
			
			return refreshed;
		}

		public int Count
		{
			get {return mTable.Count;}
		}

		/// <summary>
		/// Removes the conditions only; Channel and InvalidException stay as they are.
		/// </summary>
		public void Clear()
		{
			mTable.Clear();
		}

		public bool Invalid
		{
			get {return InvalidException != null;}
		}

		public Exception InvalidException
		{
			get {return mInvalidException;}
		}
	}
}
