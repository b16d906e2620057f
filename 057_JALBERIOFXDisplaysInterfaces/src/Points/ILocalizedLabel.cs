using System;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
	/// <summary>
	/// Interface with all the necessary information to rebuild the labels.
	/// </summary>
	public interface ILocalizedLabel : ICloneable
	{
		Location CurrentLocation { get; }
		/// <summary>
		/// Moves the label by taking x and y as two integers, whereas points move by a whole
		/// Location.
		/// </summary>
		void Move(int x,int y);
		string Value { get; }
	}
}
