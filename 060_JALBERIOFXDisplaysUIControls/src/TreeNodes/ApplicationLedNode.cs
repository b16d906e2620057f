/*
 * Tree node for an application LED: it shows the LED's name and uses one icon key, taken from
 * IconFactory for this display, whether selected or not.
 */
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls.TreeNodes {
	internal class ApplicationLedNode : CustomTreeNode<IApplicationLed> {
		internal ApplicationLedNode(IDisplay display, IApplicationLed led) : base(led) {
			this.Text = led.Name;
			string key = IconFactory.GetLedKey(display, led);
			this.ImageKey = key;
			this.SelectedImageKey = key;
		}
		
	}
}
