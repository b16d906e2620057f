/*
 * Abstract scheduler tab that owns a lazily created Tabs collection. Each constructor runs the
 * base Tab constructor first and then initializes that collection with the given ConditionStore.
 */
using JALBERIO.Skin.Core.UI;


namespace JALBERIO.Skin.Core
{
	public abstract class SchedulerTab : Tab
	{
		#region member variables

		private Tabs mTabs;

		#endregion

		public SchedulerTab(ConditionStore conditionStore, string name, string description, string details)
			: base(name, description, details)
		{
			this.Tabs.Initialize(conditionStore);
		}

		public SchedulerTab(ConditionStore conditionStore, string name, string description, string details, int model)
			: base(name, description, details, model)
		{
			this.Tabs.Initialize(conditionStore);
		}

		public Tabs Tabs
		{
			get 
			{
				// Created on first access, so the constructors' Initialize call always finds an
				// instance.
				if (mTabs == null)
				{
					mTabs = new Tabs();
				}
				return mTabs;
			}
		}
	}
}
