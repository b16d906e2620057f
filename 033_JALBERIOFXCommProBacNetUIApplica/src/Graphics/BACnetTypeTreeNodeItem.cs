/*
 * Builds a tree node for one BACnet object type, showing the type's enum name and choosing its
 * image by the type's numeric value, the same key scheme ObjectTreeNodeItem uses.
 */
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.BACnet.Core;
namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
	/// <summary>
	/// Summary description for BACnetTypeTreeNodeItem.
	/// </summary>
	public class BACnetTypeTreeNodeItem : TreeNode
	{
		private eBACnetObjectTypes _nodeType = eBACnetObjectTypes.OBJECT_INVALID;
		public BACnetTypeTreeNodeItem(eBACnetObjectTypes type)  : base(type.ToString())
		{
			_nodeType = type;
			// For example, a type whose numeric value is 8 gets image key "8" in both the normal
			// and the selected state, so the tree's ImageList must hold images under those numeric
			// keys.
			string key = ((int)_nodeType).ToString();
			Name = _nodeType.ToString();
			ImageKey = key;
			SelectedImageKey = key;
		}

		public eBACnetObjectTypes BACnetType
		{
			get{ return _nodeType; }
		}
	}
}
