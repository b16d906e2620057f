#region Using directives

using System.Collections;
using System.Windows.Forms;


#endregion

namespace JALBERIO.Skin.Core.UI.Controls.Summary
{
	/// <summary>
	/// SummaryTab encapsulates all information related to a concrete SummaryTab
	/// </summary>
	public class SummaryTab : ReadOnlyCollectionBase
	{
		private string			mDescription;
		private string			mName;
		private string			mTitle;

		internal SummaryTab(JALBERIO.Skin.Core.UI.Controls.SummaryTab tab)
		{
			// Title comes from the tab's Description and Description from its Details, so the
			// property names here do not match the source names.
			mTitle			= tab.Tab.Description;
			mName			= tab.Tab.Name;
			mDescription	= tab.Tab.Details;

			//update contents
			tab.UpdateContents();

			//add items
			SummaryItem item;
			// Each list row must have at least three subitems, or the indexing below throws. The
			// rows are copied once, so later changes to the list are not reflected.
			foreach (ListViewItem listitem in tab.List.Items)
			{
				//create new item
				item = new SummaryItem(listitem.SubItems[0].Text, 
					listitem.SubItems[1].Text,
					listitem.SubItems[2].Text);

				//add to innerlist
				InnerList.Add(item);
			}
		}

		/// <summary>
		/// Gets the userspecified description of the page
		/// </summary>
		public string Description
		{
			get{return mDescription;}
		}

		/// <summary>
		/// Gets the title of the SummaryTab
		/// </summary>
		public string Title
		{
			get{return mTitle;}
		}

		/// <summary>
		/// Gets name of the SummaryTab
		/// </summary>
		public string Name
		{
			get{return mName;}
		}

		/// <summary>
		/// Gets a concrete summaryitem
		/// </summary>
		public SummaryItem this[int index]
		{
			// Throws if index is outside 0..Count-1.
			get{return (SummaryItem)InnerList[index];}
		}
	}
}
