using System.Collections;

namespace JALBERIO.Skin.Core.UI.Controls.Summary
{
	/// <summary>
	/// Snapshot of the enabled summary pages of a running skin, with their current values.
	/// </summary>
	public class SummaryTabs : ReadOnlyCollectionBase
	{
		internal SummaryTabs(SkinEngine engine)
		{
			if (engine.Tabs == null)
			{
				return;
			}
			foreach (object tab in engine.Tabs)
			{
				JALBERIO.Skin.Core.UI.Controls.SummaryTab summaryTab = tab as JALBERIO.Skin.Core.UI.Controls.SummaryTab;
				if (summaryTab != null && summaryTab.Tab.Enabled)
				{
					InnerList.Add(new SummaryTab(summaryTab));
				}
			}
		}

		public SummaryTab this[int index]
		{
			get { return (SummaryTab)InnerList[index]; }
		}
	}
}
