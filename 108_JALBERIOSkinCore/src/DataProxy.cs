/*
 * Sits between callers and an IDataProvider, turning provider items into plain values (doubles,
 * enum ints or byte arrays) and caching them by reference string. In Cache mode, the first read of
 * a reference goes to the provider and later reads return the cached value, even a cached
 * exception. In TransparentSingleRead mode, values live in an ExpiringCache and the plain table is
 * not updated. Any other mode reads the provider on every call and still caches the result. Read
 * does not throw: a failure is returned as the value and kept in Exception until the next Read.
 * Write sends values back to the provider through the stored ProxyItem.
 */
using System;
using System.Collections;
using System.Reflection;

namespace JALBERIO.Skin.Core
{
	using JALBERIO.Common.Items;
	using JALBERIO.Common.Items.Providers;
	using JALBERIO.Common.Types;
	using JALBERIO.Common.UoM;
	using JALBERIO.Utilities.Collections.Generics;
	
	public class DataProxy
	{
		/// <summary>
		/// Wraps one provider item, or a custom enum converter, under its reference id. Value holds
		/// the last value read or written. ExpireInterval starts at WAIT_INTERVAL and can be
		/// overridden by a property's no-cache interval.
		/// </summary>
		public class ProxyItem : IExpiringItem
		{
			private const int WAIT_INTERVAL = 5000;
			private IItem mSourceItem;
			private object mValue;
			private string mId;
			private int mExpireInternal = WAIT_INTERVAL;
			
			public ProxyItem(IItem sourceItem, string id)
			{
				mSourceItem = sourceItem;
				mId = id;
			}

			public object Value
			{
				get {return mValue;}
				set {mValue = value;}
			}

			/// <summary>
			/// A custom enum converter takes priority over the source item. Otherwise the provider
			/// value is converted, and if the provider marks it invalid the result is replaced with
			/// float.NaN.
			/// </summary>
			public object Read()
			{
				if (CustomEnumsFactory.Contains(Id))
				{
					ValueConverterBase converter = CustomEnumsFactory.GetConverter(Id);
					Value = converter.Value;
				}
				else
				{
					IValue itemValue = mSourceItem.Value;
					Value = GetItemValue(mSourceItem, itemValue);
					if (itemValue.IsInvalid)
					{
						Value = float.NaN;
					}
				}
				
				return Value;
			}

			/// <summary>
			/// Value is set only after the write succeeds, so if the write throws, Value keeps its
			/// earlier contents.
			/// </summary>
			public void Write (object value, JALBERIO.Common.UoM.eMeasureSystem unit)
			{
				if (CustomEnumsFactory.Contains(Id))
				{
					ValueConverterBase converter = CustomEnumsFactory.GetConverter(Id);
					converter.Value = value;
				}
				else
				{
					SetItemValue(mSourceItem, value, unit);
				}
				Value = value;
			}

			public IItem Source
			{
				get {return mSourceItem;}
			}

			public bool IsInvalid
			{
				get {return mSourceItem.Value.IsInvalid;}
				// Any assignment, true or false, marks the item invalid: Value becomes NaN and the
				// source gets its type's invalid value.
				set
				{
					Value = float.NaN;
					mSourceItem.Value = mSourceItem.Type.Invalid;
				}
			}

			/// <summary>
			/// A struct becomes one byte per numeric or enum field, in field order; for example,
			/// numeric 12 and enum state 2 give [12, 2]. The array is sized to the full field
			/// count, so fields of other types leave zero bytes at the end.
			/// </summary>
			private object GetItemValue (IItem item, IValue itemValue)
			{
				if (itemValue is INumericValue)
				{
					INumericValue numericValue = itemValue as INumericValue;
					double numericValueDouble = numericValue.ToNumeric();
					return numericValueDouble;
				}
				if (itemValue is IEnumValue)
				{
					int enumValueint = (itemValue as IEnumValue).ToState().Value;
					return enumValueint;
				}
				if (itemValue is IStructValue)
				{
					IFieldItems fields = (item as IStructItem).Fields;
					byte[] streamValue = new byte[fields.Count];
					int i = 0;
					foreach (IFieldItem field in fields)
					{
						if (field.Type is INumericType)
						{
							streamValue[i++] = (byte)(field.Value as INumericValue).ToNumeric();
						}
						if (field.Type is IEnumType)
						{
							streamValue[i++] = (byte)(field.Value as IEnumValue).ToState().Value;
						}
					}
					return streamValue;
				}

				throw new NotSupportedException(string.Format("{0} not supported by DataProxy.GetItemValue", item.Type.Name));
			}

			/// <summary>
			/// Uses the same layout as GetItemValue: byte i goes to the i-th numeric or enum field,
			/// and numeric values are built in the given measure system. A byte array whose length
			/// differs from the field count throws.
			/// </summary>
			private void SetItemValue (IItem item, object value, eMeasureSystem unit)
			{
				if (item.Type is INumericType)
				{
					item.Value =  (item.Type as INumericType).CreateValue(value, unit);
				}
				
				if (item.Type is IEnumType)
				{
					int valueInt = (int)value;
					item.Value = item.Type.CreateValue(valueInt);
				}
				
				if (item.Type is IStructType)
				{
					IFieldItems fields = (item as IStructItem).Fields;
					IStructItem structItem = item as IStructItem;
					byte[] streamValue = (byte[])value;
					if (streamValue.Length == fields.Count)
					{
						IValue[] itemValues = new IValue[fields.Count];
						int i = 0;
						foreach (IFieldItem field in fields)
						{
							if (field.Type is INumericType)
							{
								itemValues[i] = (field.Type as INumericType).CreateValue((int)streamValue[i++], unit);
							}
							if (field.Type is IEnumType)
							{
								itemValues[i] = field.Type.CreateValue((int)streamValue[i++]);
							}
						}
						IValue structValue = (structItem.Type as IStructType).CreateValue(itemValues);
						structItem.Value = structValue;
					}
					else
					{
						throw new ApplicationException(string.Format("Struct value stream lenght is different than number of fields {0} vs {1}", streamValue.Length, fields.Count));
					}
				}
			}

			/// <summary>
			/// Re-reads the source on each call instead of returning the stored Value.
			/// </summary>
			public object GetValue()
			{
				return Read();
			}

			public int ExpireInterval
			{
				get { return mExpireInternal; }
				set { mExpireInternal = value; }
			}
			
			public string Id
			{
				get {return mId;}
			}

			#region IExpiringItem Members

			object IExpiringItem.Value
			{
				get
				{
					return Value;
				}
				set
				{
					Value = value;
				}
			}

			#endregion
		}

		/// <summary>
		/// Maps each reference to its ProxyItem; it holds cached values and cached exceptions
		/// alike.
		/// </summary>
		private IDataProvider mProvider;
		/// <summary>
		/// Set only by Read, and cleared at the start of each call.
		/// </summary>
		private Exception mException;
		private Hashtable mTable = new Hashtable();
		private ExpiringCache mExpiringCache = new ExpiringCache();
        private eMeasureSystem mUnit = eMeasureSystem.SI;
        private ProxyMode mMode = ProxyMode.Cache;

		public DataProxy (IDataProvider provider)
		{
			if (provider == null)
			{
				throw new NullReferenceException("You cannot assign a null provider to DataProxy");
			}
			mProvider = provider;
		}

		public virtual object Read (string reference, PropertyInfo property)
		{
			mException = null;
            if (this.Mode == ProxyMode.Cache && mTable.ContainsKey(reference))
			{
				object cachedValue = (mTable[reference] as ProxyItem).Value;
				mException = cachedValue as Exception;
				return cachedValue;
			}
            // A live expiring entry is returned without setting mException, which was cleared
            // above.
            if (mMode == ProxyMode.TransparentSingleRead && mExpiringCache.Contains(reference))
			{
				return mExpiringCache.GetValue(reference);
			}
            
            ProxyItem item = null;

			try
			{
				IItem dataItem = GetItem(reference);
				item = new ProxyItem(dataItem, reference);

                // In TransparentSingleRead mode the item goes to the expiring cache without Read
                // being called here, and Cache below stores nothing.
                if (mMode == ProxyMode.TransparentSingleRead)
				{
					AddToExpiringCache(item, property);
				}
				else
				{
					item.Read();
				}
				Cache(reference, item);
				return item.Value;
			}
			catch (Exception e)
			{
				// Failures are cached too, so in Cache mode a failing reference keeps returning
				// its exception until Clear.
				mException = e;
				if (item == null)
				{
					item = new ProxyItem(null, reference);
				}
				item.Value = e;
				Cache(reference, item);

				return item.Value;
			}
		}

		/// <summary>
		/// Takes the item from the expiring cache or the table, depending on the mode, so the
		/// reference must already have been read or registered with WriteCache. Invalid values go
		/// through the IsInvalid setter; others are written in the provider's measure system, not
		/// in Unit.
		/// </summary>
		public virtual void Write (string reference, object value)
		{
			try
			{
				ProxyItem item;
                if (mMode == ProxyMode.TransparentSingleRead)
				{
					item = (ProxyItem)mExpiringCache.GetItem(reference);
				}
				else
				{
					item = mTable[reference] as ProxyItem;
				}

				if (EditableUnit.IsInvalid(value))
				{
					item.IsInvalid = true;
				}
				else
				{
					item.Write(value, GetProviderUnit());
				}

				Cache(reference, item);
			}
			catch
			{
				throw;
			}
		}

		private eMeasureSystem GetProviderUnit()
		{
			return this.Provider.UnitsOfMeasure;
		}

		/// <summary>
		/// Registers an item for the reference without reading or writing its value, so a later
		/// Write finds it; an existing entry stays unchanged, and nothing is stored in
		/// TransparentSingleRead mode.
		/// </summary>
		public virtual void WriteCache (string reference, object value)
		{
			ProxyItem item = null;
			if (mTable.ContainsKey(reference))
			{
				item = mTable[reference] as ProxyItem;
			}
			else
			{
				IItem dataItem = mProvider.RetrieveItem(reference);
				item = new ProxyItem(dataItem, reference);
			}

			Cache(reference, item);
		}

		public virtual IDataProvider Provider
		{
			get {return mProvider;}
		}

		/// <summary>
		/// Empties only the plain table; the expiring cache keeps its entries.
		/// </summary>
		public void Clear()
		{
			mTable.Clear();
			mException = null;
		}

        public ProxyMode Mode
		{
			get {return mMode;}
			set {mMode = value;}
		}

		[Obsolete("This method will be removed soon...")]
		public void ClearSingleReadCache()
		{
		}

		public Exception Exception
		{
			get {return mException;}
		}

		public bool Failed
		{
			get {return mException != null;}
		}

		public void Dispose()
		{
			if (mExpiringCache.IsRunning)
			{
				mExpiringCache.Stop();
			}
		}

		public int ChacheMinimumExpireTime
		{
			get {return mExpiringCache.MinimumExpireTime;}
		}

		public eMeasureSystem Unit
		{
			get {return mUnit;}
			set {mUnit = value;}
		}

		/// <summary>
		/// Keeps the first ProxyItem stored for a reference and copies later values into it, so
		/// anyone holding that item sees the updates.
		/// </summary>
		private void Cache (string reference, ProxyItem item)
		{
            if (Mode == ProxyMode.TransparentSingleRead)
				return;

			if (mTable.ContainsKey (reference))
			{
				(mTable[reference] as ProxyItem).Value = item.Value;
			}
			else
			{
				mTable.Add(reference, item);
			}
		}

		[Obsolete("This method will be removed soon...")]
		private void SingleReadCache(string reference, ProxyItem item)
		{
		}

		/// <summary>
		/// A reference that already contains "&amp;t" after its first character passes unchanged. A
		/// custom enum reference whose converter has that one name gets a fixed suffix before it
		/// goes to the provider, while the cache key stays the unmodified reference.
		/// </summary>
		private string FixReference (string reference)
		{
			if (reference.IndexOf("&t") > 0)
			{
				return reference;
			}

			if (CustomEnumsFactory.Contains(reference))
			{
				if (CustomEnumsFactory.GetConverter(reference).Name == "switch2enu_on_off")
				{
					return string.Format("{0}{1}", reference, "&t=95");
				}
				return reference;
			}
			return reference;
		}

		private IItem GetItem (string reference)
		{
			string temp = FixReference(reference);

            IItem item = mProvider.RetrieveItem(temp);
			return item;
		}

		/// <summary>
		/// A positive no-cache interval from the property overrides the item's default expiry; zero
		/// or less keeps WAIT_INTERVAL.
		/// </summary>
		private void AddToExpiringCache(ProxyItem item, PropertyInfo property)
		{
			if (property != null)
			{
				int interval = EditableUnit.GetNoCacheInterval(property);
				if (interval > 0)
				{
					item.ExpireInterval = interval;
				}
			}
			mExpiringCache.Add(item);
		}

        /// <summary>
        /// The expiring cache is checked first, so a reference held in both stores reports
        /// TransparentSingleRead; Condition uses this to read each reference in the mode it was
        /// stored with.
        /// </summary>
        internal ProxyMode GetProxyMode(string reference)
		{
			if (mExpiringCache.Contains(reference))
			{
                return ProxyMode.TransparentSingleRead;
			}
			if (mTable.ContainsKey(reference))
			{
                return ProxyMode.Cache;
			}
            return ProxyMode.Transparent;
		}
	}
}
