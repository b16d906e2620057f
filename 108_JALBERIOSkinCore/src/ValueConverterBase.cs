/*
 * Abstract base for converters bound to a named item and a data provider. Name, Item and Provider
 * stay null until Initialize is called. Subclasses supply Value and may override Refresh, which
 * does nothing here. Enums by default exposes EnumsList, which starts empty for subclasses to
 * fill.
 */
using System.Collections.Specialized;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.Types;


namespace JALBERIO.Skin.Core
{
	public abstract class ValueConverterBase
	{
		#region implementation of member elements

		/// <summary>
		/// Name of Field or Property.
		/// </summary>
		private string mName;

		private IItem mItem;

		private IDataProvider mProvider;

		private NameValueCollection mEnums = new NameValueCollection();

		#endregion implementation of member elements

		#region interface

		public string Name
		{
			get { return mName; }
		}

		public abstract object Value { get; set; }

		public virtual void Refresh()
		{
		}

		virtual public System.Collections.Specialized.NameValueCollection Enums
		{
			get { return this.EnumsList; }
		}

		#endregion interface

		#region private area

		public void Initialize(string name, IItem item, IDataProvider provider)
		{
			mItem = item;
			mProvider = provider;
			mName = name;
		}

		protected IDataProvider Provider
		{
			get { return mProvider; }
		}

		protected IItem Item
		{
			get { return mItem; }
		}

		protected NameValueCollection EnumsList
		{
			get { return mEnums; }
		}

		/// <summary>
		/// Returns the item's fields only when its current value is an IStructValue, casting the
		/// item to IStructItem. A null item or any other kind of value gives null.
		/// </summary>
		protected IFieldItems GetFields()
		{
			if (this.Item == null)
			{
				return null;
			}
			IValue value = Item.Value;
			if (value is IStructValue)
			{
				IFieldItems fields = (this.Item as IStructItem).Fields;
				return fields;
			}
			return null;
		}
		#endregion private area
	}
}
