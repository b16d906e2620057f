using System;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
	/// <summary>
	/// Localized label smart tag.
	/// </summary>
	[Serializable]
	public class LocalizedLabel : ILocalizedLabel
	{
		#region Constructors
		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="label">Label to copy.</param>
		protected LocalizedLabel(LocalizedLabel label)
		{
			this._location = new Location(label._location.X, label._location.Y);
			this._value = label._value;
			this._width = label._width;
		}
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="location">Location.</param>
		/// <param name="val">Value.</param>
		public LocalizedLabel(Location location, string val)
		{
			_location = location;
			_value = val;
			// Width is the character count of the text, so val must not be null.
			_width = val.Length;
		}
		#endregion
		#region Properties
		/// <summary>
		/// Current location.
		/// </summary>
		public Location CurrentLocation
		{
			get { return _location; }
			set { _location = value; }
		}
		/// <summary>
		/// Move label.
		/// </summary>
		/// <param name="x">x position.</param>
		/// <param name="y">y position.</param>
		public void Move(int x, int y)
		{
			_location = new Location(x, y);
		}
		/// <summary>
		/// Text value.
		/// </summary>
		public string Value
		{
			get { return _value; }
			set {
				this._value = value;
				this._width = this._value.Length;
			}
		}
		#endregion
		#region Methods
		/// <summary>
		/// Clone this label, return a perfect copy.
		/// </summary>
		/// <returns>A perfect copy of this instance.</returns>
		public virtual object Clone()
		{
			return new LocalizedLabel(this);
		}
		/// <summary>
		/// Check if a label is overlapping.
		/// </summary>
		/// <param name="label">Label to check for overlapping.</param>
		/// <returns>True if overlapping.</returns>
		internal bool IsOverlapped(ILocalizedLabel label)
		{
			// Throws InvalidCastException unless label is a LocalizedLabel.
			LocalizedLabel other = (LocalizedLabel)label;
			Location l = other.CurrentLocation;
			int x = l.X, y = other.CurrentLocation.Y;
			
			bool IsOverlapped = false;
			
			// Labels on different rows never overlap. The other label overlaps if its start or end
			// column falls strictly inside this one, or if it starts at or before this one and
			// ends at or after it.
			if (y == this._location.Y) {
				Location location = new Location(x, y);
				if (this.IsLocationInside(location) == true)
					IsOverlapped = true;
				
				else {
					// Example: this label at X=10 with width 5, the other at X=8 with width 4. The
					// other ends at 12, which is inside, so the result is true.
					location = new Location(x + other._width, y);
					if (this.IsLocationInside(location) == true)
						IsOverlapped = true;
					
					else if (x <= this._location.X && x + other._width >= this._location.X + this._width)
						IsOverlapped = true;
				}
			}
			
			return IsOverlapped;
		}
		/// <summary>
		/// Check wether a location is inside this label.
		/// </summary>
		/// <param name="location">Location to check.</param>
		/// <returns>True if the label is inside this label bounds.</returns>
		internal virtual bool IsLocationInside(Location location)
		{
			int diff = location.X - _location.X;
			// Both bounds are exclusive. With X=10 and width 5, only X from 11 to 14 counts as
			// inside.
			return (diff > 0 && diff < this._width);
		}
		#endregion
		#region Data Members
		/// <summary>
		/// Current location.
		/// </summary>
		protected Location _location;
		/// <summary>
		/// Text.
		/// </summary>
		protected string _value;
		/// <summary>
		/// Text label width.
		/// </summary>
		int _width;
		#endregion
	}
}
