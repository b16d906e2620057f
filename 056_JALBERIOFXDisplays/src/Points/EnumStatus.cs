using System;
using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Points
{
	/// <summary>
	/// Description of EnumStatus.
	/// </summary>
	[Serializable]
	public class EnumStatus : LogicStatus
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="name">Enum status name.</param>
		/// <param name="value">Associated raw value.</param>
		/// <param name="selected">True if value is selected.</param>
		/// <param name="appl">Display application.</param>
		/// <param name="incStatus">True if the point incriments status.</param>
		internal EnumStatus(string name, int value, bool selected, DisplayApplication appl, bool incStatus) : base(null, value, selected)
		{
			// _appl is set first because assigning Name below registers the text with the
			// application's language set only when _appl is non-null.
			_appl = appl;
			if(incStatus == false)
				_selected = false;
			this.Name = name;
			
			_selected = selected;
			
		}
		/// <summary>
		/// Constructor. Initializes a copy of the given EnumStatus.
		/// </summary>
		/// <param name="copy">Object to copy.</param>
		internal EnumStatus(EnumStatus copy) : base(copy)
		{
		}
		/// <summary>
		/// Indicates wether this EnumStatus is actually the status of its parent State.
		/// </summary>
		public override bool IsSelected
		{
			get { return _selected; }
			set
			{
				// Compared before assigning, so ChangeOccurences runs only on a real change.
				// PointStatusChanged is raised on every set, even when the value stays the same.
				bool selChg = _selected != value;
				_selected = value;
				if(selChg == true && _appl != null) {
					ChangeOccurences(_selected);
				}
				OnPointStatusChanged();
			}
		}
		/// <summary>
		/// Name of this status.
		/// </summary>
		public override string Name
		{
			get {
				string theName = _name;
				// A positive text index means the name comes from the master language. If that
				// lookup throws, the cached _name is returned instead.
				if(_nameUTId > 0) {
					try {
						theName = _appl.Languages.GetMasterLanguage()[_nameUTId].Text;
						_name = theName;
					} catch(System.Exception ) {
					}
				}
				return theName;
			}
			set {
				if( value != _name ) {
					_name = value;
					if(_appl != null) {
						((ApplicationLanguageSet)_appl.Languages).RemoveTextByIndex(this._nameUTId, value);
						_nameUTId = ((ApplicationLanguageSet)_appl.Languages).AddTextAndGetIndex(value, this._appl, this._selected);
					}
					OnPointStatusChanged();
				}
			}
		}
		/// <summary>
		/// Clone this object.
		/// </summary>
		/// <returns>
		/// A logic state equal to this, but disconnected from the current point list.
		/// </returns>
		public override object Clone()
		{
			EnumStatus status = new EnumStatus(this);
			
			return status;
		}
		/// <summary>
		/// Used when a delete action occurs.
		/// </summary>
		/// <param name="sel">True if the item is selected.</param>
		internal void SetSelected(bool sel)
		{
			// Sets the flag directly, without calling ChangeOccurences or raising
			// PointStatusChanged.
			_selected = sel;
		}
	}
}
