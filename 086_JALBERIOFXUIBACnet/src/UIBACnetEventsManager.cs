using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// Table model for the alarm event picker: an event name column and a read-only acknowledgement
    /// column, with the chosen event tracked by row index.
    /// </summary>
    internal class UIBACnetEventsManager : ITableModel
    {
        #region private constants
        /// <summary>
        /// Taken off the name column so the two widths add up to a little under the grid width, 74%
        /// plus 25%.
        /// </summary>
        private const double OFFSET_PERCENT = 0.01;
        private const double NAME_COL_PERCENT = 0.75;
        private const double ACK_COL_PERCENT = 0.25;
        #endregion
        #region private enumerators
        internal enum eUIFXEventsColumns
        {
            [Enum("Events Name")]
            Name = 0,
            [Enum("Ack Required")]
            Ack
        };
        #endregion
        #region internal & private fields
        /// <summary>
        /// Starts at 0, so CurrentRow returns the first row until a selection is made or found.
        /// </summary>
        int _currentRowIndx = 0;
        JALBERIOGrid _grdEvents = null;
        #endregion
        #region internal events
        internal event EventHandler CloseForm;
        /// <summary>
        /// Raised each time the current row changes, so listeners can refresh for the new
        /// selection.
        /// </summary>
        internal event EventHandler UpdateMsvGrid;
        #endregion
        #region internal methods
        /// <summary>
        /// Event class constructor 
        /// </summary>
        /// <param name="grdEvents"></param>
        internal UIBACnetEventsManager(JALBERIOGrid grdEvents)
        {
            _grdEvents = grdEvents;
            // Handlers are attached once here; the grid must already exist.
            _associateEvents();
        }//UIBACnetEventsManager

        /// <summary>
        /// Populate the grid of internal BACnet events
        /// </summary>
        /// <param name="uiBacProp"></param>
        /// <param name="rows"></param>
        internal void LoadEvents(JALBERIOGridRow uiBacProp, List<JALBERIOGridRow> rows)
        {
            _grdEvents.AddRow(rows);
            // Rows must be added first, because the preselection search reads the grid rows.
            _retriveCurrentItem(uiBacProp);
        }//LoadEvents
        #endregion
        #region internal properties
        /// <summary>
        /// Return the current row selected in the grid
        /// </summary>
        internal JALBERIOGridRow CurrentRow
        {
            // Throws if the grid has no rows.
            get { return (JALBERIOGridRow)_grdEvents.Rows[_currentRowIndx]; }
        }
        #endregion
        #region  events & private methods        
        /// <summary>
        /// Associate media event to these objects
        /// </summary>
        private void _associateEvents()
        {
            _grdEvents.InnerGrid.KeyDown += new KeyEventHandler(grdEvents_KeyDown);
            _grdEvents.OnCellDblClick += new JALBERIOGridCellEventHandler(grdEvents_OnCellDblClick);
            _grdEvents.OnCurrentRowChange += new JALBERIOGridCellEventHandler(grdEvents_OnCurrentRowChange);
        }//_associateEvents

        /// <summary>
        /// On current row change
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void grdEvents_OnCurrentRowChange(object sender, JALBERIOGridCellEventArgs e)
        {
            _currentRowIndx = e.RowIndex;
            if (UpdateMsvGrid != null)
            {
                UpdateMsvGrid(this, new EventArgs());
            }
        }//grdEvents_OnCurrentRowChange

        /// <summary>
        /// Double Click over grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void grdEvents_OnCellDblClick(object sender, JALBERIOGridCellEventArgs e)
        {
            if (CloseForm != null)
            {
                CloseForm(this, new EventArgs());
            }
        }//grdEvents_OnCellDblClick

        /// <summary>
        /// Close the form if grid is focused
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void grdEvents_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                // Unsubscribing before closing stops row changes during the close from moving the
                // stored selection. It is never subscribed again, so later Return presses on the
                // same grid no longer track row changes.
                _grdEvents.OnCurrentRowChange -= new JALBERIOGridCellEventHandler(grdEvents_OnCurrentRowChange);
                if (CloseForm != null)
                {
                    CloseForm(this, new EventArgs());
                }
            }
        }//grdEvents_KeyDown

        /// <summary>
        /// Retrieve internal current item
        /// </summary>
        /// <param name="uiBacProp"></param>
        private void _retriveCurrentItem(JALBERIOGridRow uiBacProp)
        {
            // With no rows nothing is preselected and the index stays 0.
            if (_grdEvents.Rows.Count > 0)
            {
                IFXBACnetObjectProperty oProp = (IFXBACnetObjectProperty)uiBacProp.BoundItem;
                if (oProp.BACnetObject != null)
                {
                    // The linked event is read from the property's present value; the cast assumes
                    // that property exists and holds an event item.
                    IFXBACnetEvent oObj = (IFXBACnetEvent)((IFXBACnetItemProperty)oProp.BACnetObject.GetPropertyById(JALBERIO.BACnet.Core.eBACnetPropertyIdentifier.PresentValue)).Item;
                    foreach (JALBERIOGridRow uiRow in _grdEvents.Rows)
                    {
                        // Matches by reference, so only the same event instance selects a row.
                        if (uiRow.BoundItem is IFXBACnetEvent && (IFXBACnetEvent)uiRow.BoundItem == oObj)
                        {
                            _currentRowIndx = uiRow.Index;
                            _grdEvents.CurrentCell = uiRow.Cells[0];
                            break;
                        }
                    }
                }
            }
        }//_retriveCurrentItem
        #endregion
        #region ITable model
        /// <summary>
        /// Return a table grid cell style
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // Every cell gets the same read-only style, so the ack checkbox cannot be edited.
            JALBERIOGridCellStyle gridCellStyle = new JALBERIOGridCellStyle();
            // Define a font for valid values
            Font valueFont = new Font("Verdana", (float)8.00, FontStyle.Regular);
            // Define font and color properties
            gridCellStyle.Font = valueFont;
            gridCellStyle.SelectionForeColor = SystemColors.ControlText;
            gridCellStyle.ForeColor = Color.Black;
            gridCellStyle.BackColor = Color.LightGray;
            gridCellStyle.SelectionBackColor = Color.RoyalBlue;
            gridCellStyle.ReadOnly = true;
            return gridCellStyle;
        }//GetCellStyle

        /// <summary>
        /// Return column number
        /// </summary>
        /// <returns></returns>
        int ITableModel.GetColumnCount()
        {
            // The column count follows the enum, so adding a member also needs cases in each
            // switch below.
            return Enum.GetValues(typeof(eUIFXEventsColumns)).Length;
        }//GetColumnCount

        /// <summary>
        /// Return column header object
        /// </summary>
        /// <param name="column"></param>
        /// <returns></returns>
        object ITableModel.GetColumnHeader(int column)
        {
            switch ((eUIFXEventsColumns)column)
            {
                case eUIFXEventsColumns.Name:
                    return EnumStringConverter.EnumToString(eUIFXEventsColumns.Name);
                case eUIFXEventsColumns.Ack:
                    return EnumStringConverter.EnumToString(eUIFXEventsColumns.Ack);
                default:
                    throw new Exception("Not managed column");                    
            }
        }//GetColumnHeader

        /// <summary>
        /// Set column size
        /// </summary>
        /// <param name="column"></param>
        /// <returns></returns>
        int ITableModel.GetColumnWidth(int column)
        {
            // Widths follow the grid width at the moment they are asked for. Example: 400 px gives
            // 296 for the name column and 100 for the ack column.
            int totWidth = _grdEvents.Size.Width;
            switch ((eUIFXEventsColumns)column)
            {
                case eUIFXEventsColumns.Name:
                    return Convert.ToInt32(totWidth * (NAME_COL_PERCENT - OFFSET_PERCENT));
                case eUIFXEventsColumns.Ack:
                    return Convert.ToInt32(totWidth * ACK_COL_PERCENT);
                default:
                    throw new Exception("Not managed column");
            }
            
        }//GetColumnWidth

        /// <summary>
        /// Return context menu
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }//GetContextMenu

        /// <summary>
        /// Return grid grid cell
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            IFXBACnetEvent obj = (IFXBACnetEvent)oJALBERIOGridRow.BoundItem;
            switch ((eUIFXEventsColumns)column)
            {
                case (eUIFXEventsColumns.Name):
                    JALBERIOTextImageCell txtImgCell = new JALBERIOTextImageCell();
                    // The name cell only gets the image here; its text comes from GetValue.
                    txtImgCell.SetImage((Image)UIBACnetResManager.RetriveImage("Event"));
                    return txtImgCell;
                case eUIFXEventsColumns.Ack:
                    JALBERIOCheckBoxCell chkBoxCell = new JALBERIOCheckBoxCell();
                    chkBoxCell.CheckBoxVisible = true;
                    return chkBoxCell;
                default:
                    throw new Exception("Not managed column");                
            }
        }//GetGridCell

        /// <summary>
        /// Return grid tooltip
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }//GetToolTip

        /// <summary>
        /// Return the value associated to its column
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            IFXBACnetEvent obj = (IFXBACnetEvent)oJALBERIOGridRow.BoundItem;
            switch ((eUIFXEventsColumns)column)
            {
                case (eUIFXEventsColumns.Name):
                    return ((IFXBACnetItem)obj).Name;
                case eUIFXEventsColumns.Ack:
                    // True maps to 1 and false to 0 for the checkbox cell.
                    return Convert.ToInt32(obj.AckRequired);
                default:
                    throw new Exception("Not managed column");
            }
        }//GetValue

        /// <summary>
        /// Refresh current row
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            //Do nothing here
        }
        #endregion
    }
}
