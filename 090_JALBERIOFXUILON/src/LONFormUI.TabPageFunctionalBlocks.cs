/*
 * Builds and drives a tab page that lists a profile's functional blocks and shows the device self
 * documentation. For the selected block it shows the name and key and lists the names of the NV
 * and CP items whose block key matches. Load fills the list from Profile, skipping blocks with key
 * 0, and selects the first entry. Selection and visibility changes refresh the details through
 * pUpdateFunctionalBlockItems. Add, edit, remove, the right-click menu and short description edits
 * act only for FastMap profiles. They delegate to the FastMap controller and then rebuild the long
 * description from the short text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;
using JALBERIO.FX.Profiles;

namespace JALBERIO.FX.UI.LON
{
	public class TabPageFunctionalBlocks : TabPageExt
	{
		/// <summary>
		/// Controls are created only outside the designer.
		/// </summary>
		public TabPageFunctionalBlocks()
		{
			if (!DesignMode)
				pInitializeComponent();
		}
		
		#region Member Load()
		/// <summary>
		/// Entries are appended without clearing the list, so Load expects an empty list.
		/// </summary>
		public override void Load()
		{
			if (null != Profile)
			{
				// Dynamic profiles cannot add blocks, and their short description is locked.
				if (Profile.Type == eLONProfileType.Dynamic)
				{
					btnAddFunctionalBlock.Visible           = false;
					txtShortNodeDescription.ReadOnly        = true;
					txtShortNodeDescription.BackColor       = SystemColors.ButtonFace;
				}
				else
				{
					btnAddFunctionalBlock.Visible = true;
				}
							
				txtLongNodeDescription.Text             = Profile.DeviceSelfDoc;
				
				// The short description is the text after the first ';'. For example, "abc;Pump"
				// gives "Pump". A ';' at position 0, or no ';' at all, leaves the box unchanged.
				if (Profile.DeviceSelfDoc.IndexOf(';') > 0)
				{
					// Setting Text also raises TextChanged, which for FastMap rebuilds the long
					// description through OnTextChangedShortNodeDescription.
					txtShortNodeDescription.Text = Profile.DeviceSelfDoc.Substring(Profile.DeviceSelfDoc.IndexOf(';') + 1);
				}

				if (LONPlugInFormController != null)
				{
					// The cast relies on a FastMap profile being paired with a
					// LONPlugInFormControllerFastMap controller.
					if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
					{
						// Only for Fast Map LON profiles
						((LONPlugInFormControllerFastMap)LONPlugInFormController).UpdateLongNodeDescription(txtLongNodeDescription, txtShortNodeDescription.Text);
					}
				}
				
				ListViewItem          lvItem;
				
				for (Int32 iIndex = 0; iIndex < Profile.FunctionalBlocks.Count; ++iIndex)
				{
					// Blocks with key 0 are never listed.
					if (Profile.FunctionalBlocks[iIndex].Key != 0)
					{
						lvItem     = new ListViewItem();
						lvItem.Tag = Profile.FunctionalBlocks[iIndex];
						
						lvItem.Text = Profile.FunctionalBlocks[iIndex].Name;
						listFunctionalBlock.Items.Add(lvItem);
					}
				}
				
				if (0 < listFunctionalBlock.Items.Count)
				{
					ILONFunctionalBlock oILonFunctionalBlock = (ILONFunctionalBlock)(listFunctionalBlock.Items[0].Tag);
					
					listFunctionalBlock.Items[0].Selected = true;
					
					txtFunctionalBlockName.Text = oILonFunctionalBlock.Name;
					txtFunctionalBlockKey.Text  = Convert.ToString(oILonFunctionalBlock.Key);
					
					pUpdateFunctionalBlockItems(oILonFunctionalBlock);
				}
			}
		}
		#endregion Member Load()
		
		/// <summary>
		/// Runs both when the page is shown and when it is hidden. It redisplays whichever block is
		/// currently selected.
		/// </summary>
		protected override void OnVisibleChanged(EventArgs e)
		{
			ListView.SelectedListViewItemCollection  oSelectedItems = listFunctionalBlock.SelectedItems;
			
			if ((null != oSelectedItems) && (0 < oSelectedItems.Count))
			{
				ILONFunctionalBlock oILonFunctionalBlock = (ILONFunctionalBlock)(oSelectedItems[0].Tag);
				
				oSelectedItems[0].Selected = true;
				
				txtFunctionalBlockName.Text = oILonFunctionalBlock.Name;
				txtFunctionalBlockKey.Text  = Convert.ToString(oILonFunctionalBlock.Key);
				
				pUpdateFunctionalBlockItems(oILonFunctionalBlock);
			}
		}

		#region Member's variables
		private ListView              listFunctionalBlock       = null;
		private ColumnHeader          header                    = null;
		private ListBox               listElement               = null;
		private Button                btnAddFunctionalBlock     = null;
		private TextBox               txtFunctionalBlockName    = null;
		private TextBox               txtFunctionalBlockKey     = null;
		private TextBox               txtLongNodeDescription    = null;
		private TextBox               txtShortNodeDescription   = null;
		
		private ContextMenuStrip      menuFunctionalBlock       = null;
		private ToolStripMenuItem     menuFunctionalBlockItemEdit   = null;
		private ToolStripMenuItem     menuFunctionalBlockItemRemove = null;
		#endregion Member's variables
        
		#region InitializeComponent()
		/// <summary>
		/// The context menu is not attached to the list; OnMouseClickListFunctionalBlock shows it
		/// by hand on right click.
		/// </summary>
		private void pInitializeComponent()
		{
			GroupBox      groupFunctionBlocksInfo        = new GroupBox();
			Label         lbFunctionalBlockList          = new Label();
			Label         lbFunctionalBlockName          = new Label();
			Label         lbFunctionalBlockKey           = new Label();
			Label         lbFunctionalBlockElement       = new Label();
			GroupBox      groupDeviceSelfDocumentation   = new GroupBox();
			Label         lbShortNodeDescription         = new Label();
			
			listFunctionalBlock = new ListView();
			header              = new ColumnHeader();
			listElement         = new ListBox();
			
			btnAddFunctionalBlock   = new System.Windows.Forms.Button();
			txtFunctionalBlockName  = new System.Windows.Forms.TextBox();
			txtFunctionalBlockKey   = new System.Windows.Forms.TextBox();
			txtLongNodeDescription  = new System.Windows.Forms.TextBox();
			txtShortNodeDescription = new System.Windows.Forms.TextBox();

			groupFunctionBlocksInfo.SuspendLayout();
			groupDeviceSelfDocumentation.SuspendLayout();
			SuspendLayout();
			// 
			// groupFunctionBlocksInfo
			// 
			groupFunctionBlocksInfo.Controls.Add(listFunctionalBlock);
			groupFunctionBlocksInfo.Controls.Add(lbFunctionalBlockName);
			groupFunctionBlocksInfo.Controls.Add(lbFunctionalBlockList);
			groupFunctionBlocksInfo.Controls.Add(listElement);
			groupFunctionBlocksInfo.Controls.Add(btnAddFunctionalBlock);
			groupFunctionBlocksInfo.Controls.Add(lbFunctionalBlockElement);
			groupFunctionBlocksInfo.Controls.Add(txtFunctionalBlockName);
			groupFunctionBlocksInfo.Controls.Add(lbFunctionalBlockKey);
			groupFunctionBlocksInfo.Controls.Add(txtFunctionalBlockKey);
			groupFunctionBlocksInfo.Location = new Point(5, 5);
			groupFunctionBlocksInfo.Name = "groupFunctionBlocksInfo";
			groupFunctionBlocksInfo.Size = new System.Drawing.Size(765, 200);
			groupFunctionBlocksInfo.TabIndex = 1;
			groupFunctionBlocksInfo.TabStop = false;
			groupFunctionBlocksInfo.Text = "Functional Block Management";
			// 
			// listView
			// 
			listFunctionalBlock.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { header });
			listFunctionalBlock.FullRowSelect = true;
			listFunctionalBlock.HeaderStyle   = System.Windows.Forms.ColumnHeaderStyle.None;
			listFunctionalBlock.HideSelection = false;
			listFunctionalBlock.MultiSelect   = false;
			listFunctionalBlock.Location      = new Point(5, 35);
			listFunctionalBlock.Name          = "listFunctionalBlock";
			listFunctionalBlock.Size          = new System.Drawing.Size(270, 130);
			listFunctionalBlock.TabIndex      = 1;
			listFunctionalBlock.UseCompatibleStateImageBehavior = false;
			listFunctionalBlock.View = System.Windows.Forms.View.Details;
			listFunctionalBlock.ItemSelectionChanged  += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(FunctionalBlockSelectionChanged);
			listFunctionalBlock.MouseClick   += new MouseEventHandler(OnMouseClickListFunctionalBlock);
			// header
			header.Text  = "";
			header.Width = 265;
			// lbFunctionalBlockElement
			lbFunctionalBlockElement.Location = new Point(510, 15);
			lbFunctionalBlockElement.Name = "lbFunctionalBlockElement";
			lbFunctionalBlockElement.Size = new System.Drawing.Size(218, 20);
			lbFunctionalBlockElement.TabIndex = 11;
			lbFunctionalBlockElement.Text = "Functional block elements";
			lbFunctionalBlockElement.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;	 
			// lbFunctionalBlockList
			lbFunctionalBlockList.Location = new Point(5, 15);
			lbFunctionalBlockList.Name = "lbFunctionalBlockList";
			lbFunctionalBlockList.Size = new System.Drawing.Size(150, 20);
			lbFunctionalBlockList.TabIndex = 0;
			lbFunctionalBlockList.Text = "Functional block list";
			lbFunctionalBlockList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// listElement
			listElement.FormattingEnabled = true;
			listElement.Location = new Point(510, 35);
			listElement.Name = "listElement";
			listElement.Size = new System.Drawing.Size(250, 134);
			listElement.TabIndex = 12;
			// btnAddFunctionalBlock
			btnAddFunctionalBlock.Location = new Point(100, 170);
			btnAddFunctionalBlock.Name = "btnAddFunctionalBlock";
			btnAddFunctionalBlock.Size = new System.Drawing.Size(75, 23);
			btnAddFunctionalBlock.TabIndex = 2;
			btnAddFunctionalBlock.Text = "Add ...";
			btnAddFunctionalBlock.Click += new System.EventHandler(OnClickAddFunctionalBlock);
			// lbFunctionalBlockName
			lbFunctionalBlockName.Location = new Point(225, 35);
			lbFunctionalBlockName.Name = "lbFunctionalBlockName";
			lbFunctionalBlockName.Size = new System.Drawing.Size(100, 20);
			lbFunctionalBlockName.TabIndex = 3;
			lbFunctionalBlockName.Text = "Name:";
			lbFunctionalBlockName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// txtFunctionalBlockName
			txtFunctionalBlockName.BackColor = this.BackColor;
			txtFunctionalBlockName.Location = new Point(325, 35);
			txtFunctionalBlockName.Name = "txtFunctionalBlockName";
			txtFunctionalBlockName.Size = new System.Drawing.Size(175, 20);
			txtFunctionalBlockName.TabIndex = 4;
			txtFunctionalBlockName.ReadOnly = true;
			// lbFunctionalBlockKey
			lbFunctionalBlockKey.Location = new Point(225, 65);
			lbFunctionalBlockKey.Name = "lbFunctionalBlockKey";
			lbFunctionalBlockKey.Size = new System.Drawing.Size(100, 20);
			lbFunctionalBlockKey.TabIndex = 5;
			lbFunctionalBlockKey.Text = "Key:";
			lbFunctionalBlockKey.TextAlign = System.Drawing.ContentAlignment.MiddleRight;		
			// txtFunctionalBlockKey
			txtFunctionalBlockKey.BackColor = this.BackColor;
			txtFunctionalBlockKey.Location = new Point(325, 65);
			txtFunctionalBlockKey.Name = "txtFunctionalBlockKey";
			txtFunctionalBlockKey.Size = new System.Drawing.Size(175, 20);
			txtFunctionalBlockKey.TabIndex = 6;
			txtFunctionalBlockKey.ReadOnly = true;
			// groupDeviceSelfDocumentation
			groupDeviceSelfDocumentation.Controls.Add(txtLongNodeDescription);
			groupDeviceSelfDocumentation.Controls.Add(lbShortNodeDescription);
			groupDeviceSelfDocumentation.Controls.Add(txtShortNodeDescription);
			groupDeviceSelfDocumentation.Location = new Point(5, 205);
			groupDeviceSelfDocumentation.Name = "groupDeviceSelfDocumentation";
			groupDeviceSelfDocumentation.Size = new System.Drawing.Size(765, 155);
			groupDeviceSelfDocumentation.TabIndex = 2;
			groupDeviceSelfDocumentation.TabStop = false;
			groupDeviceSelfDocumentation.Text = "Device's Self Documentation";
			// txtLongNodeDescription
			txtLongNodeDescription.BackColor = System.Drawing.SystemColors.Control;
			txtLongNodeDescription.BorderStyle = System.Windows.Forms.BorderStyle.None;
			txtLongNodeDescription.Cursor = System.Windows.Forms.Cursors.Default;
			txtLongNodeDescription.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(0)));
			txtLongNodeDescription.ForeColor = Color.Black;
			txtLongNodeDescription.Location = new Point(10, 75);
			txtLongNodeDescription.Multiline = true;
			txtLongNodeDescription.Name = "txtLongNodeDescription";
			txtLongNodeDescription.ReadOnly = true;
			txtLongNodeDescription.Size = new System.Drawing.Size(745, 70);
			txtLongNodeDescription.TabIndex = 3;
			txtLongNodeDescription.TabStop = false;
			// lbShortNodeDescription
			lbShortNodeDescription.Location = new Point(10, 20);
			lbShortNodeDescription.Name = "lbShortNodeDescription";
			lbShortNodeDescription.Size = new System.Drawing.Size(200, 15);
			lbShortNodeDescription.TabIndex = 0;
			lbShortNodeDescription.Text = "Short node description";
			// txtShortNodeDescription
			txtShortNodeDescription.Location = new Point(10, 40);
			txtShortNodeDescription.Name = "txtShortNodeDescription";
			txtShortNodeDescription.Size = new System.Drawing.Size(250, 20);
			txtShortNodeDescription.TabIndex = 1;
			txtShortNodeDescription.KeyPress += TextEditFilter.OnKeyPress;
			txtShortNodeDescription.TextChanged += TextEditFilter.OnTextChange;
			txtShortNodeDescription.TextChanged += new System.EventHandler(OnTextChangedShortNodeDescription);
			txtShortNodeDescription.MaxLength = 64;
			// tabPageFunctionalBlocks
			Controls.Add(groupDeviceSelfDocumentation);
			Controls.Add(groupFunctionBlocksInfo);
			Name = "tabPageFunctionalBlocks";
			Text = "Functional Blocks";
			groupFunctionBlocksInfo.ResumeLayout(false);
			groupFunctionBlocksInfo.PerformLayout();
			groupDeviceSelfDocumentation.ResumeLayout(false);
			groupDeviceSelfDocumentation.PerformLayout();
			ResumeLayout(false);

            menuFunctionalBlock           = new System.Windows.Forms.ContextMenuStrip();
            menuFunctionalBlockItemEdit   = new System.Windows.Forms.ToolStripMenuItem();
			menuFunctionalBlockItemRemove = new System.Windows.Forms.ToolStripMenuItem();
			menuFunctionalBlock.Items.Add(menuFunctionalBlockItemEdit);
			menuFunctionalBlock.Items.Add(menuFunctionalBlockItemRemove);
			
			menuFunctionalBlock.Name         = "menuFunctionalBlock";
			menuFunctionalBlock.Size         = new Size(126, 26);
			menuFunctionalBlock.Text		 = "";
			
			menuFunctionalBlockItemEdit.Name = "menuFunctionalBlockItemEdit";
			menuFunctionalBlockItemEdit.Size = new System.Drawing.Size(125, 22);
			menuFunctionalBlockItemEdit.Image = Resource.Edit;
			menuFunctionalBlockItemEdit.Text = "Edit Functional Block";
			menuFunctionalBlockItemEdit.Click+= new System.EventHandler(OnClickFunctionalBlockItemEdit);
			
		    menuFunctionalBlockItemRemove.Name = "menuFunctionalBlockItemRemove";
			menuFunctionalBlockItemRemove.Size = new System.Drawing.Size(125, 22);
			menuFunctionalBlockItemRemove.Image = Resource.Remove;
			menuFunctionalBlockItemRemove.Text = "Remove Functional Block";
			menuFunctionalBlockItemRemove.Click+= new System.EventHandler(OnClickFunctionalBlockItemRemove);
		}
		#endregion InitializeComponent()

		/// <summary>
		/// ItemSelectionChanged also fires on deselection, with e.Item being the item that lost
		/// selection. The fields then show that block until another is selected.
		/// </summary>
		private void FunctionalBlockSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
		{
			ILONFunctionalBlock oILonFunctionalBlock = (ILONFunctionalBlock)(e.Item.Tag);
									
			txtFunctionalBlockName.Text  = oILonFunctionalBlock.Name;
			txtFunctionalBlockKey.Text   = Convert.ToString(oILonFunctionalBlock.Key);
			
			pUpdateFunctionalBlockItems(oILonFunctionalBlock);
		}
		
		/// <summary>
		/// Items without a block are skipped, and NV items are listed before CP items.
		/// </summary>
		private void pUpdateFunctionalBlockItems(ILONFunctionalBlock oILonFunctionalBlock)
		{
			listElement.Items.Clear();
			
			if (null != Profile)
			{
				for (Int32 iIndex = 0; iIndex < Profile.NVItems.Count; ++iIndex)
				{
					ILONNetworkItem  oItem = Profile.NVItems[iIndex];
					
					if ((null != oItem.FunctionalBlock) && (oILonFunctionalBlock.Key == oItem.FunctionalBlock.Key))
					{
						listElement.Items.Add(oItem.Name);
					}
				}
				
				for (Int32 iIndex = 0; iIndex < Profile.CPItems.Count; ++iIndex)
				{
					ILONNetworkItem  oItem = Profile.CPItems[iIndex];
					
					if ((null != oItem.FunctionalBlock) && (oILonFunctionalBlock.Key == oItem.FunctionalBlock.Key))
					{
						listElement.Items.Add(oItem.Name);
					}
				}
			}
		}
		
		private void OnClickAddFunctionalBlock(object sender, System.EventArgs e)
		{
			if (LONPlugInFormController != null)
			{
				if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
				{
					((LONPlugInFormControllerFastMap)LONPlugInFormController).AddFunctionalBlock(listFunctionalBlock);
					((LONPlugInFormControllerFastMap)LONPlugInFormController).UpdateLongNodeDescription(txtLongNodeDescription, txtShortNodeDescription.Text);
				}
			}
		}
		
		private void OnClickFunctionalBlockItemEdit(object sender, System.EventArgs e)
		{
			if (LONPlugInFormController != null)
			{
				if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
				{
					// Functional Blocks are visible only for Fast Map
					((LONPlugInFormControllerFastMap)LONPlugInFormController).EditFunctionalBlock(listFunctionalBlock);
					((LONPlugInFormControllerFastMap)LONPlugInFormController).UpdateLongNodeDescription(txtLongNodeDescription, txtShortNodeDescription.Text);
				}
			}
		}
		
		private void OnClickFunctionalBlockItemRemove(object sender, System.EventArgs e)
		{
			if (LONPlugInFormController != null)
			{
				if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
				{
					((LONPlugInFormControllerFastMap)LONPlugInFormController).RemoveFunctionalBlock(listFunctionalBlock);
					((LONPlugInFormControllerFastMap)LONPlugInFormController).UpdateLongNodeDescription(txtLongNodeDescription, txtShortNodeDescription.Text);
					
					// The details are cleared because the removed block may have been the one
					// displayed.
					txtFunctionalBlockKey.Text  = "";
					txtFunctionalBlockName.Text = "";
					
					listElement.Items.Clear();
				}
			}
		}
		
		private void OnMouseClickListFunctionalBlock(Object sender, MouseEventArgs e)
		{
			if (LONPlugInFormController != null)
			{
				if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
				{
					// Functional Blocks are visible only for Fast Map
					if (MouseButtons.Right == e.Button)
					{
						ListView.SelectedListViewItemCollection  oSelectedItems = listFunctionalBlock.SelectedItems;
						
						if ((null != oSelectedItems) && (0 < oSelectedItems.Count))
						{
							// Cursor.Position is in screen coordinates, which Show(Point) expects.
							menuFunctionalBlock.Show(Cursor.Position);
						}
					}	
				}			
			}			
		}
		 
		 /// <summary>
		 /// TextEditFilter.OnTextChange was attached first, so it runs before this handler on each
		 /// change.
		 /// </summary>
		 private void OnTextChangedShortNodeDescription(object sender, EventArgs e)
		 {
		 	if (LONPlugInFormController != null)
			{
				if (LONPlugInFormController.Profile.Type == eLONProfileType.FastMap)
				{
					((LONPlugInFormControllerFastMap)LONPlugInFormController).UpdateLongNodeDescription(txtLongNodeDescription, ((TextBox)sender).Text);
				}			
			}			
		 }
		 
	 }
}
