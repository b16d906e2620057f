using DevComponents.DotNetBar;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core.UI.Controls
{
	/// <summary>
	/// Position of the image in the tab item header.
	/// </summary>
	public enum HeaderImagePosition
	{
		/// <summary>
		/// Image appears left of the caption text.
		/// </summary>
		Left,

		/// <summary>
		/// Image appears right of the caption text.
		/// </summary>
		Right

	} //HeaderImagePosition
}
