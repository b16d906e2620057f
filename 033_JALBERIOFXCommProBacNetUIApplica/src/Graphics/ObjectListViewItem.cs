/*
 * Shows a BACnet object as a list view item labelled with its name. When the name is empty, the
 * label is the instance number taken from its object identifier. The item's image is keyed by the
 * object's numeric type value.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
	/// <summary>
	/// Summary description for ObjectListViewItem.
	/// </summary>
	public class ObjectListViewItem : ListViewItem
	{
		private ICommProObject _bacNetObject;
		public ObjectListViewItem(ICommProObject bacNetObject) : 
			base(bacNetObject.Name()) 
		{
			// this reference the instance of the parent object
			_bacNetObject = bacNetObject;

			ImageKey = ((int)bacNetObject.Type()).ToString();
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
		}
	}
}
