/*
 * Supplies a base for context menus backed by a ContextMenuStrip: derived classes fill the strip
 * through the protected add helpers, and Show pops it up at the mouse position. The group helpers
 * wrap a list of items in one submenu entry and add nothing when the list is empty. CheckSender
 * gives a group radio-style checking. LoggerContextMenu builds a two-entry menu, save and clear,
 * whose texts come from resource keys and whose clicks go to SaveLogger and ClearLogger.
 */
using System.Windows.Forms;
using System.Drawing;

using System.Collections.Generic;


namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
	internal abstract class CommProContextMenu
	{
		protected ContextMenuStrip _cxMenu;
		protected System.Resources.ResourceManager _rsM;
		private LoggerCallback _loggerCallBack;
		public CommProContextMenu(System.Resources.ResourceManager ResManager, LoggerCallback loggerCallBack)
		{
			_rsM = ResManager;
			_loggerCallBack = loggerCallBack;
			_cxMenu = new ContextMenuStrip();
		}

		public void Show()
		{
			_cxMenu.Show(Cursor.Position);
		}

		protected LoggerCallback LoggerCallback()
		{
			return _loggerCallBack;
		}

		/// <summary>
		/// Appends items in list order after any already present; the list itself is only read.
		/// </summary>
		protected void AddItemsToContextMenu(ref List<ToolStripMenuItem> ItemsToAdd)
		{
			for (int i = 0; i < ItemsToAdd.Count; i++)
			{
				_cxMenu.Items.Add(ItemsToAdd[i]);
			}
		}

		protected void AddItemToContextMenu(ref ToolStripMenuItem ItemsToAdd)
		{
			_cxMenu.Items.Add(ItemsToAdd);
		}

		/// <summary>
		/// An empty list adds nothing to the strip, and the new group item is simply dropped.
		/// </summary>
		protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName)
		{
			ToolStripMenuItem Group = new ToolStripMenuItem();
			if (GroupToAdd.Count != 0)
			{
				Group.Text = GroupName;
				for (int i = 0; i < GroupToAdd.Count; i++)
				{
					Group.DropDownItems.Add(GroupToAdd[i]);
				}
			    _cxMenu.Items.Add(Group);
			}
		}

		protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName)
		{
			ToolStripMenuItem Group = new ToolStripMenuItem();
			if (GroupToAdd.Count != 0)
			{
				Group.Text = GroupName;
				for (int i = 0; i < GroupToAdd.Count; i++)
				{
					Group.DropDownItems.Add(GroupToAdd[i]);
				}
				_cxMenu.Items.Add(Group);
			}
		}

		/// <summary>
		/// The image is set before the emptiness test, but an empty list still adds nothing.
		/// </summary>
		protected void AddGroupToContextMenu(ref List<ToolStripItem> GroupToAdd, string GroupName, Image GroupImage)
		{
			ToolStripMenuItem Group = new ToolStripMenuItem();
			Group.Image = GroupImage;
			if (GroupToAdd.Count != 0)
			{
				Group.Text = GroupName;
				for (int i = 0; i < GroupToAdd.Count; i++)
				{
					Group.DropDownItems.Add(GroupToAdd[i]);
				}
				_cxMenu.Items.Add(Group);
			}
		}

		protected void AddGroupToContextMenu(ref List<ToolStripMenuItem> GroupToAdd, string GroupName, Image GroupImage)
		{
			ToolStripMenuItem Group = new ToolStripMenuItem();
			Group.Image = GroupImage;
			if (GroupToAdd.Count != 0)
			{
				Group.Text = GroupName;
				for (int i = 0; i < GroupToAdd.Count; i++)
				{
					Group.DropDownItems.Add(GroupToAdd[i]);
				}
				_cxMenu.Items.Add(Group);
			}
		}

		protected void AddSeparatorToContextMenu()
		{
			ToolStripSeparator Separator = new ToolStripSeparator();
			_cxMenu.Items.Add(Separator);
		}


		/// <summary>
		/// Picks the first top-level item whose Text equals GroupName and checks only the sender
		/// among its drop-down items; for a group A, B, C with sender B, B becomes checked and A
		/// and C unchecked.
		/// </summary>
		protected void CheckSender(object sender, string GroupName)
		{
			foreach (ToolStripItem ToolStripMenuItem in _cxMenu.Items)
			{
				if (ToolStripMenuItem.Text == GroupName)
				{
					//this senderwill be checked and the rest no
					foreach (ToolStripMenuItem t in ((ToolStripMenuItem)ToolStripMenuItem).DropDownItems)
					{
						if (t == (ToolStripMenuItem)sender)
						{
							t.Checked = true;
						}
						else
						{
							t.Checked = false;
						}
					}
					break;
				}
			}
		}

	}


	internal partial class LoggerContextMenu : CommProContextMenu
	{
		/// <summary>
		/// Member names double as resource keys through ToString, so renaming a member changes
		/// which text is looked up.
		/// </summary>
		private enum eDeviceCtxMenuUiOPerations
		{
			KEY_CM_LOG_SAVE = 0,
			KEY_CM_LOG_CLEAR
		}
		/// <summary>
		/// Passes a null logger callback, so LoggerCallback() returns null for this menu.
		/// </summary>
		public LoggerContextMenu() : base(BACnetResourcesManager.Instance(), null)
		{
			CreateLoggerContextMenu();
		}

		/// <summary>
		/// Call order sets menu order: save appears above clear.
		/// </summary>
		private void CreateLoggerContextMenu()
		{
			AddSaveItem();
			AddClearItem();
		}

		private void AddClearItem()
		{
			string TextMenuItem = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_LOG_CLEAR.ToString());
			ToolStripMenuItem MenuItems = new ToolStripMenuItem(TextMenuItem);
			MenuItems.Image = Properties.Resources.trash;
			MenuItems.Click += ClearLogger;
			AddItemToContextMenu(ref MenuItems);
		}

		private void AddSaveItem()
		{

			string TextMenuItem = Utilities.GetTextFromKey(_rsM, eDeviceCtxMenuUiOPerations.KEY_CM_LOG_SAVE.ToString());
			ToolStripMenuItem MenuItems = new ToolStripMenuItem(TextMenuItem);
			MenuItems.Image = Properties.Resources.save;
			MenuItems.Click += SaveLogger;
			AddItemToContextMenu(ref MenuItems);
		}
	}
}
