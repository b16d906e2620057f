/*
 * Caches values of IExpiringItem objects and refreshes them in the background on a thread-pool
 * worker. Add wraps each item in an ExpiringItem and fetches its value at once. When autoStart is
 * on, Add also starts ScanCache, which repeatedly asks every item to update and then sleeps for
 * the shortest interval seen. Changes to the table and each scan pass take both the mItems lock
 * and the mSemaphore event, and give up with ApplicationException after 30 seconds. Values are
 * read and written through each item's reader-writer lock.
 */
using System;
using System.Collections;
using System.Threading;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core
{
	public class ExpiringCache
	{
		#region Fields
		private const int WAIT_TIME = 30000;
		private bool mIsRunning;
		private bool mCancel;
		private Hashtable mItems = new Hashtable();
		private bool mAutoStart = true;
		private ManualResetEvent mSemaphore = new ManualResetEvent( true );
		/// <summary>
		/// Only ever lowered, by Add, and never raised by Remove or Clear; it is also the worker's
		/// sleep time in milliseconds.
		/// </summary>
		private int mMinExpireTime = int.MaxValue;
		#endregion

		public ExpiringCache()
		{
		}

		/// <summary>
		/// Passing false means items are stored and fetched once on Add, but no background refresh
		/// runs.
		/// </summary>
		public ExpiringCache( bool autoStart ) : this()
		{
			mAutoStart = autoStart;
		}

		public void Add( IExpiringItem item )
		{
			if( item.ExpireInterval < mMinExpireTime )
			{
				mMinExpireTime = item.ExpireInterval;
			}

			if( !mItems.ContainsKey( item.Id ) )
			{
				ExpiringCache.ExpiringItem eitem = new ExpiringItem( item );
				// The event is reset while the table changes and set again in finally, so other
				// callers waiting on it wait up to WAIT_TIME; a timeout throws instead of adding.
				if( mSemaphore.WaitOne( WAIT_TIME, false ) )
				{
					lock(mItems)
					{
						try
						{
							mSemaphore.Reset();
							mItems.Add( item.Id, eitem );
						}
						finally
						{
							mSemaphore.Set();
						}
					}
				}
				else
				{
					throw new ApplicationException("Unable to add a new expiringitem on ExpirationCache within scheduled time.");
				}

				// Runs outside the lock; a new item's last update is DateTime.MinValue, so this
				// first call always fetches its value.
				eitem.Update();

				if( !IsRunning && mAutoStart)
				{
					Start();
				}
			}
			else
			{
				throw new ArgumentException( string.Format( "Expiring cache already contains an intem with id={0}", item.Id ) );
			}
		}

		public void Remove( string id )
		{
			if( mSemaphore.WaitOne( WAIT_TIME, false ) )
			{
				lock( mItems )
				{
					try
					{
						mSemaphore.Reset();
						mItems.Remove( id );
					}
					finally
					{
						mSemaphore.Set();
					}
				}
			}
			else
			{
				throw new ApplicationException("Unable to remove expiringitem from ExpirationCache within scheduled time.");
			}
		}

		public void Clear()
		{
			// Stop only raises mCancel; the worker exits after its current pass and sleep, and
			// IsRunning stays true until then, so Start does nothing in that window.
			Stop();
			if( mSemaphore.WaitOne( WAIT_TIME, false ) )
			{
				lock( mItems )
				{
					try
					{
						mSemaphore.Reset();
						mItems.Clear();
					}
					finally
					{
						mSemaphore.Set();
					}
				}
			}
			else
			{
				throw new ApplicationException("Unable to clear ExpirationCache within scheduled time.");
			}
		}

		public bool IsRunning
		{
			get{ return mIsRunning; }
		}

		public void Stop()
		{
			mCancel = true;
		}

		#region ThreadPool
		private void Start()
		{
			if( !IsRunning )
			{
				mCancel = false;
				ThreadPool.QueueUserWorkItem( new WaitCallback( ScanCache ) );
				mIsRunning = true;
			}
		}

		#endregion

		#region IDataProvider proxy
		public object GetValue( string id )
		{
			if( Contains( id ) )
			{
				ExpiringItem item = (ExpiringItem)mItems[ id ];
				return item.Value;
			}
			return null;
		}

		public IExpiringItem GetItem( string id )
		{
			// Unlike GetValue there is no Contains check: an unknown id yields a null entry and
			// the property access throws NullReferenceException.
			ExpiringItem item = (ExpiringItem)mItems[ id ];
			return item.Item;
		}

		public void SetCacheValue( string id, object value )
		{
			if( Contains( id) )
			{
				ExpiringItem item = (ExpiringItem)mItems[ id ];
				item.SetValue( value );
			}
		}

		public bool Contains( string id )
		{
			return mItems.ContainsKey( id );
		}
		#endregion

		public int MinimumExpireTime
		{
			get
			{
				if( mItems.Count != 0 )
				{
					return mMinExpireTime;
				}
				else
				{
					// -1 marks an empty cache, since mMinExpireTime stays int.MaxValue until the
					// first Add.
					return -1;
				}
			}
		}

		#region ThreadSafe
		private void ScanCache( object stateInfo )
		{
			try
			{
				// The loop sleeps the shortest interval of its items between passes; each item's own
				// interval decides whether Update fetches anything.
				while( !mCancel )
				{
					if( mSemaphore.WaitOne( WAIT_TIME, false ) )
					{
						lock( mItems )
						{
							try
							{
								mSemaphore.Reset();
								foreach( ExpiringItem item in mItems.Values )
								{
									item.Update();
								}
							}
							finally
							{
								mSemaphore.Set();
							}
						}
					}
					// Example: with items of 5000 and 1000 ms the loop wakes about every second,
					// and the 5000 ms item fetches again only on the first pass more than 5000 ms
					// after its last fetch.
					Thread.Sleep( mMinExpireTime );
				}
				mIsRunning = false;
			}
			catch
			{
				// If a pass throws, the flag is cleared so that a later Add can start a new
				// worker, and the exception is rethrown.
				mIsRunning = false;
				throw;
			}
		}

		private class ExpiringItem
		{
			private const int WAIT_INTERVAL = 2000;
			private IExpiringItem mItem;
			private volatile object mValue;
			private ReaderWriterLock mLock = new ReaderWriterLock();
			private DateTime mLastUpdate = DateTime.MinValue;
			public string ID;
			public ExpiringItem( IExpiringItem item )
			{
				mItem = item;
				ID = (item as DataProxy.ProxyItem).Id;
			}

			public IExpiringItem Item
			{
				get{ return mItem; }
			}

			public object Value
			{
				get
				{
					// AcquireReaderLock throws ApplicationException if the lock is not granted
					// within 2000 ms.
					mLock.AcquireReaderLock( WAIT_INTERVAL );
					try
					{
						return mItem.Value;
					}
					finally
					{
						mLock.ReleaseReaderLock();
					}
				}
			}

			public void Update()
			{
				if( (DateTime.Now-mLastUpdate).TotalMilliseconds > mItem.ExpireInterval )
				{
					try
					{
						// A failing fetch stores the exception object itself as the value, so
						// GetValue callers may receive an Exception instead of data; the timestamp
						// is updated either way, so the next attempt waits a full interval.
						object result = mItem.GetValue();

						SetValue( result );
					}
					catch( Exception exp )
					{
						SetValue( exp );
					}
					finally
					{
						mLastUpdate = DateTime.Now;
					}
				}
			}
		
			public void SetValue(object value)
			{
				try
				{
					mLock.AcquireWriterLock( WAIT_INTERVAL );
						mItem.Value = value;
				}
				finally
				{
					mLock.ReleaseWriterLock();	
				}
			}
		}
		#endregion
	}
}
