using System;

namespace JALBERIO.FX.Displays.Interfaces
{
	/// <summary>
	/// Represents a string that can be used as a the text that will be showed in a display item.
	/// </summary>
	public interface IUserText : System.IComparable
	{
		/// <summary>
		/// Gets the raw text.
		/// </summary>
		string Text { get; set; }

		/// <summary>
		/// Gets the max length in characters.
		/// </summary>
		int MaxLength { get; }

		/// <summary>
		/// Gets the length of this string in bytes.
		/// </summary>		
		int Occurencies { get; }
	}
}
