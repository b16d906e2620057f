/*
 * Lets the user pick an application event from a grid and shows, in a second grid, the name and
 * present value of the multistate value object related to the selected event. The
 * UIBACnetEventsManager acts as the table model of the events grid and tracks its current row. The
 * form itself is the model of the second grid, whose two rows read their values from that current
 * row. The manager raises UpdateMsvGrid to have the second grid rebuilt and CloseForm to close the
 * dialog.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.Common.UI.UserControls;
using JALBERIO.UI.UserControls.TableDataGridView;
using System.Drawing;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.Utilities;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FX.UI.BACnet
{
    public partial class FXEventsFrm : Form, ITableModel
    {
        private const string FRM_CAPTION_FX_EVENTS = "Select an application event";

        /// <summary>
        /// Table model of grdFXEvent; its CurrentRow is the selected event that both FXBACnetEvent
        /// and the second grid read.
        /// </summary>
        private UIBACnetEventsManager _UIEventsManager = null; 


        /// <summary>
        /// Returns the selected row's bound item when it is an IFXBACnetItem, otherwise null, for
        /// example when a non-event row is selected.
        /// </summary>
        internal IFXBACnetItem FXBACnetEvent
        {
            get 
            {
                JALBERIOGridRow sJALBERIOGridRow = _UIEventsManager.CurrentRow;

                if (sJALBERIOGridRow.BoundItem is IFXBACnetItem)
                {
                    return (IFXBACnetItem)sJALBERIOGridRow.BoundItem;
                }

                return null;
            }
        }

        public FXEventsFrm(JALBERIOGridRow uiBacProp, List<JALBERIOGridRow> rows)
        {
            InitializeComponent();

            // _initControls creates the events manager, so it has to run before _associateEvents
            // subscribes to that manager's events.
            _initControls(uiBacProp, rows);
            _associateEvents();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // This handler sets OK only when an event is selected; it never sets Cancel itself.
            if(null != FXBACnetEvent)
                this.DialogResult = DialogResult.OK;

            this.Close();
        }

        #region UIEventsManager events handlers

        private void UIEventsManager_CloseForm(object sender, EventArgs e)
        {
            // Same rule as the OK button, applied to a close requested by the events manager.
            if (null != FXBACnetEvent)
                this.DialogResult = DialogResult.OK;

            this.Close();
        }

        private void UIEventsManager_UpdateMsvGrid(object sender, EventArgs e)
        {
            // Rows are cleared first because _createMsvGridRows always adds two new rows; their
            // cells then re-read the current event.
            grdMultistateValue.RemoveAllRows();

            _createMsvGridRows();
        }

        #endregion 
        
        private void _initControls(JALBERIOGridRow uiBacProp, List<JALBERIOGridRow> rows)
        {
            Text = FRM_CAPTION_FX_EVENTS;
            // Cancel is the starting result; only the handlers above change it to OK.
            this.DialogResult = DialogResult.Cancel;

            _UIEventsManager = new UIBACnetEventsManager(grdFXEvent);
            grdFXEvent.TableModel = this._UIEventsManager;
            // Events are loaded before _associateEvents subscribes, so any CloseForm or
            // UpdateMsvGrid raised during loading is not handled by this form.
            this._UIEventsManager.LoadEvents(uiBacProp, rows);

            grdMultistateValue.TableModel = this;

            _createMsvGridRows();
        }

        private void _associateEvents()
        {
            btnOK.Click += new EventHandler(btnOK_Click);

            _UIEventsManager.CloseForm += new EventHandler(UIEventsManager_CloseForm);
            _UIEventsManager.UpdateMsvGrid += new EventHandler(UIEventsManager_UpdateMsvGrid);
        }

        private void _createMsvGridRows()
        {
            // Rows are bound to property identifiers rather than objects; the shown values come
            // from the current event each time a cell is built.
            grdMultistateValue.AddRow(new JALBERIOGridRow(null, eBACnetPropertyIdentifier.ObjectName));
            grdMultistateValue.AddRow(new JALBERIOGridRow(null, eBACnetPropertyIdentifier.PresentValue));
        }

        #region ITableModel Members

        JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle style = new JALBERIOGridCellStyle();
            Font fontStyle = new Font("Verdana", 8F, FontStyle.Regular);

            style.Font = fontStyle;
            style.SelectionBackColor = Color.RoyalBlue;
            style.SelectionForeColor = SystemColors.ControlText;
            style.ForeColor = Color.Black;

            style.ReadOnly = true;

            return style;
        }

        int ITableModel.GetColumnCount()
        {
            return Enum.GetValues(typeof(eUIBACnetPropertiesColumns)).Length;
        }

        object ITableModel.GetColumnHeader(int column)
        {
            switch (column)
            {
                case (int)eUIBACnetPropertiesColumns.Name:
                    return EnumStringConverter.EnumToString(eUIBACnetPropertiesColumns.Name);

                case (int)eUIBACnetPropertiesColumns.Value:
                    return EnumStringConverter.EnumToString(eUIBACnetPropertiesColumns.Value);

                default: 
                    throw new Exception("Not managed column");
            }
        }

        int ITableModel.GetColumnWidth(int column)
        {
            const int MARGIN = 2;

            // If the enum has two members: 327 / 2 - 2 = 161 with integer division.
            return grdMultistateValue.Size.Width / Enum.GetValues(typeof(eUIBACnetPropertiesColumns)).Length - MARGIN;
        }

        ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            switch (column)
            {
                case (int)eUIBACnetPropertiesColumns.Name:
                    return new DataGridViewTextBoxCell();

                case (int)eUIBACnetPropertiesColumns.Value:
                    // The ObjectName row is plain text; the other row adds an image looked up from
                    // the current event's related item.
                    if ((eBACnetPropertyIdentifier)oJALBERIOGridRow.BoundItem == eBACnetPropertyIdentifier.ObjectName)
                        return new DataGridViewTextBoxCell();

                    JALBERIOTextImageCell xJALBERIOTextImageCell = new JALBERIOTextImageCell();
                    Image xImage = UIBACnetResManager.RetriveImage(((IFXBACnetEvent)this._UIEventsManager.CurrentRow.BoundItem).RelatedItem);
                    xJALBERIOTextImageCell.SetImage(xImage);

                    return xJALBERIOTextImageCell;

                default:
                    throw new Exception("Not managed column");
            }
        }

        string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            switch (column)
            {
                case (int)eUIBACnetPropertiesColumns.Name:
                    // The Name column shows the identifier's enum name, such as ObjectName.
                    return ((eBACnetPropertyIdentifier)oJALBERIOGridRow.BoundItem).ToString();

                case (int)eUIBACnetPropertiesColumns.Value:
                    // Value shows the event's own name on the ObjectName row and the related
                    // item's name on the other row.
                    if ((eBACnetPropertyIdentifier)oJALBERIOGridRow.BoundItem == eBACnetPropertyIdentifier.ObjectName)
                        return ((IFXBACnetEvent)this._UIEventsManager.CurrentRow.BoundItem).Name;

                    return ((IFXBACnetEvent)this._UIEventsManager.CurrentRow.BoundItem).RelatedItem.Name;

                default:
                    throw new Exception("Not managed column");
            }
        }

        void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {

        }
        #endregion

    }
}
