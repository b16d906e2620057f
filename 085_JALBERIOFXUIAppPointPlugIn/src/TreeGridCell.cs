/*
 * Draws a tree-style cell in a DataGridView whose rows are TreeGridNode objects. Painting lays out
 * three things left to right, all shifted by the node's indentation level: an expand/collapse
 * glyph, an icon picked from the node's item type, then the cell text. Drawing is clipped to the
 * cell and the previous clip is restored at the end. A click on the cell toggles the row node's
 * expanded state.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.FX.UI.AppPointPlugIn
{
    public class TreeGridCell : DataGridViewTextBoxCell
    {
        public TreeGridCell()
            : base()
        {
        }

        /// <summary>
        /// Requires the cell to sit in a grid and its row to be a TreeGridNode, otherwise the cast
        /// throws.
        /// </summary>
        private TreeGridNode pGetParent()
        {
            return ((TreeGridNode)this.DataGridView.Rows[this.RowIndex]);
        }

        protected override void Paint(Graphics graphics, Rectangle clipBounds,
         Rectangle cellBounds, int rowIndex,
         DataGridViewElementStates cellState, object value,
         object formattedValue, string errorText,
         DataGridViewCellStyle cellStyle,
         DataGridViewAdvancedBorderStyle advancedBorderStyle,
         DataGridViewPaintParts paintParts)
        {
            // Horizontal gap from the icon's left edge to where the text starts; some item types
            // change it below.
            int iImageXOffsetBase = 22;
            int iImageYOffset = -1;
            Image imageCurrent = null;
            TreeGridNode tnNode = pGetParent();
            int iIndentation = tnNode.IndentationLevel;
            
            // Passes empty value and formatted value so the base class paints only background and
            // borders, not the text, which is drawn later at the indented position.
            base.Paint(graphics, clipBounds, cellBounds, rowIndex,
                cellState, "", "", errorText, cellStyle,
                advancedBorderStyle, paintParts);

            // Saves the current clip and limits drawing to this cell so indented images and text
            // cannot spill into neighbouring cells.
            Region regionOld = graphics.Clip;
            using (Region cellRegion = new Region(cellBounds))
                graphics.Clip = cellRegion;

            switch (tnNode.Expanded)
            {
                case ExpandedStatus.None:
                    imageCurrent = Resources.img_spacer;
                    break;
                case ExpandedStatus.Collapsed:
                    imageCurrent = Resources.img_collapsed;
                    break;
                case ExpandedStatus.Expanded:
                    imageCurrent = Resources.img_expanded;
                    break;
            }

            // Each indentation level is 20 px. For example, at level 2 with cellBounds.X = 100 the
            // glyph goes at 140, the type icon at 160 and the text at 182.
            graphics.DrawImage(imageCurrent, cellBounds.X + 20 * iIndentation, cellBounds.Y + iImageYOffset);

            // Item types not matched below keep this spacer as their icon.
            imageCurrent = Resources.img_spacer;

            // Network and device items share the same mapping. A non-field input shows cp if
            // permanent and in otherwise, and an output shows out. A field item shows the
            // permanent-field icon if permanent, else the volatile-field icon for input and the
            // output-field icon for anything else.
            if (tnNode.ItemType == ItemTypes.NetworkItem)
            {
                if (!tnNode.IsFieldItem())
                {
                    switch (tnNode.Direction)
                    {
                        case JALBERIO.Common.Items.eDirection.Input:
                            if(tnNode.IsPermanent())
                                imageCurrent = Resources.img_cp;
                            else
                                imageCurrent = Resources.img_in;
                            break;
                        case JALBERIO.Common.Items.eDirection.Output:
                            imageCurrent = Resources.img_out;
                            break;
                    }
                }
                else
                {
                    if (tnNode.IsPermanent()) imageCurrent = Resources.img_PermanentField;
                    else {
                        if (tnNode.Direction == JALBERIO.Common.Items.eDirection.Input) imageCurrent = Resources.img_VolatileField;
                        else
                            imageCurrent = Resources.img_OutputField;
                    }
                }
            }
            else if (tnNode.ItemType == ItemTypes.DeviceItem)
            {

                if (!tnNode.IsFieldItem())
                {
                    switch (tnNode.Direction)
                    {
                        case JALBERIO.Common.Items.eDirection.Input:
                            if (tnNode.IsPermanent())
                                imageCurrent = Resources.img_cp;
                            else
                                imageCurrent = Resources.img_in;
                            break;
                        case JALBERIO.Common.Items.eDirection.Output:
                            imageCurrent = Resources.img_out;
                            break;
                    }
                }
                else
                {
                    if (tnNode.IsPermanent()) imageCurrent = Resources.img_PermanentField;
                    else
                    {
                        if (tnNode.Direction == JALBERIO.Common.Items.eDirection.Input) imageCurrent = Resources.img_VolatileField;
                        else
                            imageCurrent = Resources.img_OutputField;
                    }
                }
            }
                
            else if (tnNode.ItemType == ItemTypes.DeviceApp)
            {
                // The device icon is drawn 4 px higher than other icons, and the text starts 36 px
                // after it instead of 22.
                iImageXOffsetBase = 22 + 14;
                iImageYOffset = -1 - 4;
                // Assumes BoundItem is a DeviceApplication whose Device is a BaseDevice.
                JALBERIO.FX.Applications.DeviceApplication da = (JALBERIO.FX.Applications.DeviceApplication)pGetParent().BoundItem;
               
                imageCurrent = ((JALBERIO.FX.Devices.BaseDevice)da.Device).Icon.ToBitmap();
            }
            else if (tnNode.ItemType == ItemTypes.MacroObject)
            {
                imageCurrent = Resources.img_MacroObject;

            }
            else if (tnNode.ItemType == ItemTypes.NativeObject)
            {
                JALBERIO.FX.Objects.NativeObject nobj = (JALBERIO.FX.Objects.NativeObject)tnNode.BoundItem;
                // A custom image from the plug-in server, when one exists, is moved 4 px down with
                // text 2 px closer. Otherwise the generic native-object image is used with the
                // default offsets.
                imageCurrent = AppPointPlugInSvr.GetInstance().GetNativeObjectImage(nobj);
                if (imageCurrent != null)
                {
                    iImageYOffset = iImageYOffset + 4;
                    iImageXOffsetBase = iImageXOffsetBase - 2;
                }
                else
                {
                    imageCurrent = Resources.img_NativeObject;
                }
            }
            else if (tnNode.ItemType == ItemTypes.ObjectOutput)
            {
                imageCurrent = Resources.img_out;
            }

            graphics.DrawImage(imageCurrent, cellBounds.X + 20 * iIndentation + 20, cellBounds.Y + iImageYOffset);
     
            // The value is cast to String, so any other non-null type throws. Text uses the grid's
            // default font in black, 5 px below the cell top.
            if(value != null)
                    graphics.DrawString((String)value, DataGridView.DefaultCellStyle.Font,
                        Brushes.Black, (float)cellBounds.X + 20 * iIndentation + 20 + iImageXOffsetBase ,
                        (float)cellBounds.Y + 5);

            // Restores the saved clip and disposes the saved region.
            graphics.Clip = regionOld;
            regionOld.Dispose();
        }

        protected override void OnClick(DataGridViewCellEventArgs e)
        {
            base.OnClick(e);
            // A click anywhere in the cell, not only on the glyph, toggles the row after base
            // click handling.
            pGetParent().ToggleExpanded();
        }
    }
}
