/*
 * Shows a read-only, single-column list of mandatory links that are not connected, with a warning
 * line above it. The caller passes ready-made grid rows, which the constructor stores. The Load
 * handler then makes the form itself the grid's table model and adds the rows, so the callbacks
 * below decide each row's text, icon cell and style. Rows bound to a MissingLink show its object
 * name with an icon for its object type. Any other row shows its parent's property name in red
 * with the error icon.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.UI.UserControls.TableDataGridView;
using System.Drawing;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.BACnet
{
    public partial class CheckMissingLinkFrm : Form, ITableModel
    {
        private const string WARNING_MESSAGE_TXT = "There are some mandatory items not connected.";
        private const string WARNING_MESSAGE_ICO = "ErrorIcon";

        /// <summary>
        /// Rows supplied by the caller; the list is only read when the form loads, so items added
        /// to it before then still appear.
        /// </summary>
        private List<JALBERIOGridRow> _rows = null;

        public CheckMissingLinkFrm(List<JALBERIOGridRow> JALBERIOGridRows)
        {
            InitializeComponent();

            _associateEvents();

            _rows = JALBERIOGridRows;
        }

        private void frm_Load(object sender, EventArgs e)
        {
            // The model is set before the rows are added so the grid can ask these callbacks for
            // columns and cells.
            grdMissingLink.TableModel = this;
            grdMissingLink.AddRow(_rows);

            lblWarning.Text = WARNING_MESSAGE_TXT;
            picWarning.Image = UIBACnetResManager.RetriveImage(WARNING_MESSAGE_ICO);
        }

        private void _associateEvents()
        {
            this.Load += new EventHandler(frm_Load);
        }

        #region ITableModel Members

        JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            JALBERIOGridCellStyle style = new JALBERIOGridCellStyle();

            Font fontStyle = new Font("Verdana", 8F, FontStyle.Regular);

            style.Font = fontStyle;
            style.SelectionForeColor = SystemColors.ControlText;
            style.ForeColor = Color.Black;
            style.SelectionBackColor = Color.LightGray;
            style.BackColor = Color.LightGray;

            style.ReadOnly = true;

            // Rows not bound to a MissingLink get red text; every row keeps the grey background
            // and stays read-only.
            MissingLink xMissingLink = oJALBERIOGridRow.BoundItem as MissingLink;

            if (xMissingLink == null)
            {
                style.ForeColor = Color.Red;
            }

            return style;
        }

        int ITableModel.GetColumnCount()
        {
            return Enum.GetValues(typeof(CheckMissingLinkFrm.eUIMissingLinkColumns)).Length;
        }

        object ITableModel.GetColumnHeader(int column)
        {
            // The column index is not used: the enum has a single member, so every header is that
            // member's attribute text.
            return EnumStringConverter.EnumToString(CheckMissingLinkFrm.eUIMissingLinkColumns.MissingLink);
        }

        int ITableModel.GetColumnWidth(int column)
        {
            const int MARGIN = 2;

            // With the designer width of 387 and one column: 387 / 1 - 2 = 385.
            return grdMissingLink.Size.Width / Enum.GetValues(typeof(CheckMissingLinkFrm.eUIMissingLinkColumns)).Length - MARGIN;
        }

        ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            MissingLink xMissingLink = oJALBERIOGridRow.BoundItem as MissingLink;

            if (xMissingLink != null)
            {
                return new JALBERIOTreeGridCell(UIBACnetResManager.RetriveImage(xMissingLink.ObjectType.ToString()), 0);
            }

            return new JALBERIOTreeGridCell(UIBACnetResManager.RetriveImage(WARNING_MESSAGE_ICO), 1);
        }

        string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            MissingLink xMissingLink = oJALBERIOGridRow.BoundItem as MissingLink;

            if (xMissingLink != null)
            {
                return ((MissingLink)oJALBERIOGridRow.BoundItem).ObjectName;
            }

            // A row without a MissingLink takes the property name from its parent row, whose bound
            // item is cast straight to MissingLink.
            return ((MissingLink) oJALBERIOGridRow.ParentNode.BoundItem).PropertyName;
        }

        void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
        }

        #endregion

        private enum eUIMissingLinkColumns
        {
            [EnumAttribute("Missing mandatory link")]
            MissingLink = 0
        }

    }
}
