/*
 * Lets a form report through MustSwitchMode whether it must switch mode.
 */
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.UI.LON
{
	public interface ISwitchableForm
	{
		bool MustSwitchMode { get; }
	}
}
