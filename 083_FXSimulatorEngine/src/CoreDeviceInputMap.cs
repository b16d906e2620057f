/*
 * Pairs a simulable item with an input object and keeps such pairs in a synchronized collection,
 * whose lookup by input returns the paired item, or null when no pair matches.
 */
using JALBERIO.FX;
using JALBERIO.Common.Collections;

namespace FXSimulatorEngine
{
	internal class CoreDeviceInputMap
	{
		public ISimulableItem SimItem=null;
		public InputBase InputType=null;
	}
	internal class CoreDeviceInputMaps:SyncronizedCollection
	{
		private void Add(CoreDeviceInputMap cdEl)
		{
			this.InnerList.Add(cdEl);
		}
		private void Remove(CoreDeviceInputMap cdEl)
		{
			this.InnerList.Remove(cdEl);
		}
		private void Remove(int idx)
		{
			this.InnerList.RemoveAt(idx);
		}
		private ISimulableItem GetSimItmByInputBase(InputBase InBase)
		{
			foreach (CoreDeviceInputMap cm in this.InnerList)
			{
				// Uses ==, so the first matching pair in the list wins.
				if (cm.InputType ==InBase)
					return cm.SimItem;
			}

			return null;
		}
	}
}
