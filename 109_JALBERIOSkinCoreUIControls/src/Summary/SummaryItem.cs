/*
 * Read-only record of a name, a value and a description, all strings fixed once at construction.
 */
namespace JALBERIO.Skin.Core.UI.Controls.Summary
{
	public class SummaryItem
	{
		private string mName;
		private string mValue;
		private string mDescription;

		/// <summary>
		/// Internal, so only this assembly creates items; arguments are stored as given, null
		/// included.
		/// </summary>
		internal SummaryItem(string name, string value, string description)
		{
			this.mName = name;
			this.mValue = value;
			this.mDescription = description;

		} //SummaryItem

		public string Name
		{
			get { return mName; }

		} //Name

		public string Description
		{
			get { return mDescription; }
		} //Description

		public string Value
		{
			get { return mValue; }
		} //Value

	} //SummaryItem
}
