using System;
using System.Xml;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Points
{
	/// <summary>
	/// Preference Datapoint.
	/// </summary>
	[Serializable]
	public class PreferenceDataPoint : DataPoint, IPreferenceDataPoint
	{
		/// <summary>
		/// Copy constructor, shallow copy.
		/// Note that default value is not copied because Points cannot be renamed.
		/// </summary>
		/// <param name="point">Point that is the source of this instance.</param>
		internal PreferenceDataPoint(PreferenceDataPoint point) : base(point)
		{
			this._referencedItem = point._referencedItem;
			this._passwordLevel = point._passwordLevel;
			// Statuses that the copy shares with the source also get this point's handler, so a
			// change on one of them notifies both points.
			this._renamedStatuses = point._renamedStatuses.Clone(eCloningMode.Shallow);
			
			foreach(IEnumStatus status in this._renamedStatuses)
			{
				((LogicStatus)status).PointStatusChanged += new EventHandler(this.Point_ValueChanged);
			}
			
		}
		internal PreferenceDataPoint(string name, IPreference refItem, ILevel pwdLevel, ObservableSet<IEnumStatus> statuses, DisplayApplication appl) : base(name, appl)
		{
			_referencedItem = refItem;
			_renamedStatuses = statuses;
			_passwordLevel = pwdLevel;
			// A null set only skips subscription here. The count, label, serialization and
			// SetApplication members enumerate the set, so they need it assigned.
			if(_renamedStatuses != null) {
				foreach(IEnumStatus status in _renamedStatuses) {
					((LogicStatus)status).PointStatusChanged += new EventHandler(this.Point_ValueChanged);
				}
			}
		}
		/// <summary>
		/// Any selection or name change on a status is reported as a change of this point's value.
		/// </summary>
		internal void Point_ValueChanged(object sender, EventArgs args)
		{
			this.OnPointValueChanging(this);
		}
		#region Properties
		/// <summary>
		/// Total number of associated states.
		/// </summary>
		public virtual int CountAssociatedStates
		{
			get { return _renamedStatuses.Count; }
		}
		/// <summary>
		/// Get a value describing actual preference value.
		/// </summary>
		public override string PointValueLabel
		{
			get {
				// The first selected status gives the label. With none selected, the label is an
				// empty string.
				string res = "";
				foreach(IEnumStatus status in this.RenamedStatuses) {
					if(status.IsSelected == true) {
						res = status.Name;
						break;
					}
				}
				return res;
			}
		}
		/// <summary>
		/// Item this datapoint is referenced to.
		/// </summary>
		public IPreference ReferencedItem
		{
			get { return _referencedItem; }
			set { _referencedItem = value; }
		}
		/// <summary>
		/// List of user renamed states.
		/// </summary>
		public ObservableSet<IEnumStatus> RenamedStatuses
		{
			get { return _renamedStatuses; }
			set { _renamedStatuses = value; }
		}
		/// <summary>
		/// Password level required to access the status or request values.
		/// </summary>
		public ILevel PasswordLevel
		{
			get { return _passwordLevel; }
			set { _passwordLevel = value; }
		}
		#endregion
		#region Methods
		public override object Clone()
		{
			// Always throws. Within the assembly, the internal copy constructor duplicates a point
			// instead.
			throw new System.InvalidOperationException("Preference DataPoints cannot be cloned");
		}
		/// <summary>
		/// Writes the PwdLevelId and PreferenceId attributes, then one State element per status.
		/// Both the level and the preference references must be non-null.
		/// </summary>
		protected internal override void InnerSerialize(System.Xml.XmlDocument doc, System.Xml.XmlNode dataPointNode)
		{
			//Attributes
			XmlUtility.AddAttribute(doc, dataPointNode, "PwdLevelId", this._passwordLevel.Id);
			XmlUtility.AddAttribute(doc, dataPointNode, "PreferenceId", this._referencedItem.Id);
			//Enum Statuses
			System.Xml.XmlElement states = XmlUtility.AddNode(doc, dataPointNode, "States");
			System.Xml.XmlElement state;
			foreach(IEnumStatus status in this._renamedStatuses) {
				state = XmlUtility.AddNode(doc, states, "State");
				XmlUtility.AddAttribute(doc, state, "Value", status.Value);
				// The language text index is stored here, not the name text itself.
				XmlUtility.AddAttribute(doc, state, "TextId", ((LogicStatus)status).NameUTId);
				// IsDefault is written only for selected statuses and is absent on the others.
				if(status.IsSelected == true)
					XmlUtility.AddAttribute(doc, state, "IsDefault", true);
			}
		}
		internal IEnumStatus GetStatusFromId(int id)
		{
			// Matches on the raw Value, not on position in the set.
			IEnumStatus stat = this._renamedStatuses.Find(delegate(IEnumStatus st) { return st.Value == id; });
			return stat;
		}
		public override void SetApplication(JALBERIO.Common.Displays.IDisplayApplication app)
		{
			base.SetApplication(app);
			
			// The loop casts each status to IApplicationDependentItem, so every status must
			// implement it.
			foreach(IApplicationDependentItem item in _renamedStatuses) {
				item.SetApplication(app);
			}
		}
		#endregion
		#region Data Members
		/// <summary>
		/// Referenced item.
		/// </summary>
		protected IPreference _referencedItem;
		///<summary>
		///List of user renamed states.
		///</summary>
		protected ObservableSet<IEnumStatus> _renamedStatuses;
		/// <summary>
		/// Password level required to change datapoint value.
		/// </summary>
		protected ILevel _passwordLevel;
		#endregion
	}
}
