/*
 * Shows a BACnet object as a tree node labelled with its name. When the name is empty, the label
 * is the instance number taken from its BACnet object identifier.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
	/// <summary>
	/// Summary description for ObjectTreeNodeItem.
	/// </summary>
	public class ObjectTreeNodeItem : TreeNode
	{
		private ICommProObject _bacNetObject=null;
		public ObjectTreeNodeItem(ICommProObject bacNetObject) : 
			base(bacNetObject.Name()) 
		{
			// this reference the instance of the parent object
			_bacNetObject = bacNetObject;
			_init();
		}

		public ICommProObject Object
		{
			get{ return _bacNetObject; }
		}

		private void _init()
		{
			if (_bacNetObject.Name().Length == 0)
			{
				Text = (CommProUtility.GetObjInstanceFromObjIdentifier(_bacNetObject.BACnetObjectIdentifier())).ToString();
			}
			else
			{
				Text = _bacNetObject.Name();
			}
			// The numeric type value is the image key in both states, matching the keys
			// BACnetTypeTreeNodeItem uses for type nodes, so both node kinds share one image list.
			string key = ((int)_bacNetObject.Type()).ToString();

			ImageKey = key;
			SelectedImageKey = key;
		}
	}
}
