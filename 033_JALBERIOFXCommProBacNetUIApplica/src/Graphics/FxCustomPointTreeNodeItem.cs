using System.Windows.Forms;
using System.Drawing;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
	/// <summary>
	/// Summary description for FxCustomPointTreeNodeItem.
	/// </summary>
	public class FxCustomPointTreeNodeItem : TreeNode
	{
		private IFxCustomItem _customItem;

		/// <summary>
		/// Both Name and Text come from the item name, so a node can be found by key under that
		/// name.
		/// </summary>
		public FxCustomPointTreeNodeItem(IFxCustomItem bacNetObject) 
		{
			// this reference the instance of the parent object
			_customItem = bacNetObject;
			
			// the name of the node
			this.Name = this._customItem.Name;
			this.Text = this._customItem.Name;
			// "CP" must exist as a key in the tree's image list, or the node shows no image.
			ImageKey = "CP";
			SelectedImageKey = "CP";
		}

		public IFxCustomItem Object
		{
			get{ return _customItem; }
		}

	}

}
