/*
 * Binds a three-byte reference to an IItem and names the item by its type. One constructor has the
 * shared item maker create the item from the third byte; the other takes an item from the caller.
 * Both copy the reference, build a hex key from it and take the third byte as the factor. They
 * then choose a display name from the item's numeric type id and write it onto the item.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects
{
	internal class FxCustomItem : IFxCustomItem
	{
		/// <summary>
		/// A private copy of the first three bytes. Reference exposes this array, and changes made
		/// through it do not update ReferenceKey or Factor.
		/// </summary>
		private byte[] _fwReference;
		private IItem _IItem;
		private string _name = string.Empty;
		private string _referenceKey = string.Empty;
		/// <summary>
		/// Both constructors overwrite this with the third reference byte, so it ends in 0 to 255.
		/// </summary>
		private int _factor = 255;
		private IFxCustomPoint _owner;

		private const int FX_WEEKLY_SCHEDULER_ID = 40050;
		private const int FX_ON_OFF_SCHEDULER_ID = 40060;

		private const int FX_WEEKLY_ALTERNATE_SCHEDULER_ID = 40051;
		private const int FX_ON_OFF_ALTERNATE_SCHEDULER_ID = 40061;

		private const int FX_CALENDAR_ID = 40070;

		private const string FX_WEEKLY_SCHEDULER_NAME = "Weekly Scheduler";
		private const string FX_ON_OFF_SCHEDULER_NAME = "OnOff Scheduler";

		private const string FX_WEEKLY_ALTERNATE_SCHEDULER_NAME = "Alternate Weekly Scheduler";
		private const string FX_ON_OFF_ALTERNATE_SCHEDULER_NAME = "Alternate OnOff Scheduler";

		private const string FX_CALENDAR_NAME = "Exception Day Calendar";


		//reference[0] & reference[1] & factor
		public FxCustomItem(byte[] reference, IFxCustomPoint owner)
		{
			this._fwReference = new byte[3];
			// Copies the first three bytes and ignores any extra bytes. A null reference or one
			// shorter than three makes Array.Copy throw.
			Array.Copy(reference, this._fwReference, this._fwReference.Length);

			foreach (byte b in this._fwReference)
			{
				// Two lowercase hex digits per byte, so {0x0A, 0x01, 0xFF} gives "0a01ff".
				this._referenceKey += b.ToString("x2");
			}

			_owner = owner;
			this._factor = Convert.ToInt32(this._fwReference[2]);
			// The item must exist before _setItemName, which reads its type. _name has not been
			// chosen yet when it is passed here.
			this._IItem = FxItemMaker.Instance().MakeItem(this._factor, this._name);
			this._setItemName();
			// If the type id matches no case, _name stays empty and that empty name is written to
			// the item.
			this._IItem.Name = this._name;
		}


		public FxCustomItem(byte[] reference, IItem item, IFxCustomPoint owner)
		{
			this._fwReference = new byte[3];
			Array.Copy(reference, this._fwReference, this._fwReference.Length);

			foreach (byte b in this._fwReference)
			{
				this._referenceKey += b.ToString("x2");
			}

			this._owner = owner;
			this._factor = Convert.ToInt32(this._fwReference[2]);
			this._IItem = item;
			this._setItemName();
			// This overwrites any name the caller's item already had.
			this._IItem.Name = this._name;
		}


		public string Name
		{
			get { return this._name; }
		}

		public string ReferenceKey
		{
			get { return this._referenceKey; }
		}

		public int Factor
		{
			get { return this._factor; }
		}

		public byte[] Reference
		{
			get { return this._fwReference; }
		}

		public IItem IItem
		{
			get { return this._IItem; }
		}

		public IFxCustomPoint Owner
		{
			get { return this._owner; }
		}


		private void _setItemName()
		{
			// Five numeric ids are mapped to names, and any other id leaves _name unchanged.
			switch (this._IItem.Type.NumericID)
			{
				case FX_WEEKLY_SCHEDULER_ID: this._name = FX_WEEKLY_SCHEDULER_NAME; break;
				case FX_WEEKLY_ALTERNATE_SCHEDULER_ID: this._name = FX_WEEKLY_ALTERNATE_SCHEDULER_NAME; break;

				case FX_ON_OFF_SCHEDULER_ID: this._name = FX_ON_OFF_SCHEDULER_NAME; break;
				case FX_ON_OFF_ALTERNATE_SCHEDULER_ID: this._name = FX_ON_OFF_ALTERNATE_SCHEDULER_NAME; break;

				case FX_CALENDAR_ID: this._name = FX_CALENDAR_NAME; break;
			}
		}
	}
}
