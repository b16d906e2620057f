// File:TableModelJGrid.cs   
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.FX.Devices.Iom;

namespace JALBERIO.FX.UI.Iom
{
    /// <summary>
    /// Feeds a tree-style grid through ITableModel. Each row's BoundItem is an IomDevice, an
    /// IomObjects group or an IomPoint. Every method first branches on that type, then on the
    /// column index, which runs from 0 to 3. Rows bound to an IomPointAttribute get a null cell
    /// from GetGridCell and a null value from GetValue.
    /// </summary>
    public class TableModelJGrid : ITableModel
    {
        #region Fields

        /// <summary>
        /// Used only for column 0 styling. A new Font built from this name is created on every
        /// GetCellStyle call.
        /// </summary>
        private const string K_FONT_NAME = "Microsoft Sans Serif";

        /// <summary>
        /// Column 0 labels for IomObjects group rows, keyed by object type in _initData.
        /// </summary>
        private const string K_UNIVERSAL_INPUT = "Universal Input";
        private const string K_DIGITAL_INPUT = "Digital Input";
        private const string K_ANALOG_OUTPUT = "Analog Output";
        private const string K_DIGITAL_OUTPUT = "Digital Output"; 

        /// <summary>
        /// Indexes 0 to 6 are used: 6 for device rows, 0 for group rows and as the fallback, and 1
        /// to 5 for points by type and value. The list must hold at least seven images for those
        /// lookups.
        /// </summary>
        private ImageList _imgTree;
        /// <summary>
        /// GetContextMenu returns this menu for column 0 of device rows; the select menu below is
        /// returned for column 0 of group rows.
        /// </summary>
        private ContextMenuStrip _editContextMenu;
        private ContextMenuStrip _selectContextMenu;
        /// <summary>
        /// Filled once in the constructor with exactly four keys. GetValue indexes it with
        /// IomObjects.TypeId, so a TypeId outside those four throws KeyNotFoundException.
        /// </summary>
        private Dictionary<ObjectTypeName, string> _objectNameStringHash;
       
        #endregion Fields

        #region Constructor

        public TableModelJGrid(ImageList imgTree, 
                                ContextMenuStrip editContextMenu, 
                                ContextMenuStrip selectContextMenu)
        {
            _imgTree = imgTree;
            _editContextMenu = editContextMenu;
            _selectContextMenu = selectContextMenu;
            _objectNameStringHash = new Dictionary<ObjectTypeName, string>();
            // This must run before GetValue is asked for a group row's column 0, or the lookup
            // finds no key.
            _initData(); 
        }
        #endregion Constructor

        #region ITableModel Member

        /// <summary>
        /// To map cell with image and style
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            Font oFont = new System.Drawing.Font(K_FONT_NAME, 8, FontStyle.Regular);
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            
            // Gray is the default. Only column 0 device rows and editable column 2 point cells
            // switch to white; columns outside 0 to 3 keep just this default.
            oCellStyle.SelectionBackColor = Color.LightGray;
            oCellStyle.BackColor = Color.LightGray;

            switch (column)
            {
                case 0: // Point Name
                    if (oJALBERIOGridRow.BoundItem is IomDevice)
                    {
                        oCellStyle.BackColor = Color.White;
                        // Device rows are highlighted with the named system color ActiveCaption.
                        // Group and point rows stay gray.
                        oCellStyle.SelectionBackColor = Color.FromName(KnownColor.ActiveCaption.ToString());
                    }
                    else
                    {
                        oCellStyle.BackColor = Color.LightGray;
                    }
                    
                    oCellStyle.ForeColor = Color.Black ;
                    oCellStyle.Font = oFont;
                    oCellStyle.ReadOnly = true;
                    break;
                case 1: // Use
                    oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    oCellStyle.ReadOnly = true;
                    break;

                case 2: // Use As
                    if (oJALBERIOGridRow.BoundItem is IomPoint)
                    {
                        if (!(oJALBERIOGridRow.BoundItem is IomPointAttribute))
                        {
                            IomPoint bItem = oJALBERIOGridRow.BoundItem as IomPoint;
                            // && binds tighter than ||, so this reads as (ObjectTypeId == 0 and
                            // AO) or DO. For example, a DO point with ObjectTypeId 5 is read-only,
                            // while an AO point with ObjectTypeId 3 and any UI or DI point stay
                            // editable and white. GetGridCell and GetValue repeat this same test,
                            // so all three must change together.
                            if ((bItem.ObjectTypeId == 0) && (bItem.ObjectTypeName == ObjectTypeName.AO)
                                || (bItem.ObjectTypeName == ObjectTypeName.DO))
                                oCellStyle.ReadOnly = true;
                            else
                                oCellStyle.BackColor = Color.White;
                            // Applies to both branches, so read-only and editable point cells
                            // select blue.
                            oCellStyle.SelectionBackColor = Color.Blue;
                        }
                        else
                            oCellStyle.ReadOnly = true;
                    }
                    // Applies to every row in column 2, but group and device rows are neither
                    // whitened nor marked read-only here.
                    oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;                   
                    break;

                case 3: // Physical Channel
                    oCellStyle.ReadOnly = true;
                    oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;   
                    break;
            }
            return oCellStyle; 
        }

        public int GetColumnCount()
        {
            // Must agree with the switches in the other methods, which handle columns 0 to 3.
            return 4; 
        }

        public object GetColumnHeader(int column)
        {
            // Column 0 gets an empty header. Columns outside 0 to 3 return null.
            string sColumnText = null;

            switch (column)
            {
                case 0:
                    sColumnText = "";
                    break;
                case 1:
                    sColumnText = "Use";
                    break;
                case 2:
                    sColumnText = "Use as";
                    break;
                case 3:
                    sColumnText = "Physical Channel";
                    break;          
            }
            return sColumnText; 
        }

        public int GetColumnWidth(int column)
        {
            // Columns outside 0 to 3 return a width of 0.
            int iValue = 0;

            switch (column)
            {
                case 0:
                    iValue = 220;
                    break;
                case 1:
                    iValue = 50;
                    break;
                case 2:
                    iValue = 100;
                    break;
                case 3:
                    iValue = 100;
                    break;
            }
            return iValue;
        }

        public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            ContextMenuStrip contextMenu = null;
            // A null row gets no menu. Point rows and every column except 0 also get null.
            if (oJALBERIOGridRow == null) return contextMenu;

            switch (column)
            {
                case 0:
                    if (oJALBERIOGridRow.BoundItem is IomDevice)
                        contextMenu = _editContextMenu;
                    else if (oJALBERIOGridRow.BoundItem is IomObjects)
                        contextMenu = _selectContextMenu;
                    else
                        contextMenu = null;   // no context Menu   
                    break;
                default:
                    contextMenu = null;   // no context Menu              
                    break;
            }
            return contextMenu;
        }

        public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            DataGridViewCell oCell = null;
            // Rows that are neither groups, devices nor plain points fall through with null.
            // RefreshCell treats that null as "leave the existing cell".
            if (oJALBERIOGridRow.BoundItem is IomObjects || oJALBERIOGridRow.BoundItem is IomDevice)
            {
                // Selects image 6 for device rows and image 0 for group rows. Every column other
                // than 0 of these rows is a plain text box.
                int iImageIndex = (oJALBERIOGridRow.BoundItem is IomDevice) ? 6:0;

                switch (column)
                {
                    case 0:
                        oCell = new JALBERIOTreeGridCell(_imgTree.Images[iImageIndex], 0); 
                        break;
                    default:
                        oCell = new DataGridViewTextBoxCell(); 
                        break;
                }             
            }
            else
            {
                // Attribute rows are excluded here and also in GetValue and RefreshRow, so they
                // never get a new cell.
                if (oJALBERIOGridRow.BoundItem is IomPoint && !(oJALBERIOGridRow.BoundItem is IomPointAttribute))
                {
                    IomPoint oPoint = oJALBERIOGridRow.BoundItem as IomPoint;

                    switch (column)
                    {
                        case 0: // Point Name
                            oCell = new JALBERIOTreeGridCell((Image)_getHwPointImage(oPoint), 0);
                            break;
                        case 1: // Use
                            // The check box shows the 1 or 0 that GetValue returns from
                            // IsSelected.
                            oCell = new JALBERIOCheckBoxCell();
                            (oCell as JALBERIOCheckBoxCell).CheckBoxVisible = true;
                            (oCell as JALBERIOCheckBoxCell).Enabled = true;
                            break;
                        case 2: // Use As
                            IomPoint oItem = oJALBERIOGridRow.BoundItem as IomPoint;
                            // Same read-only test as in GetCellStyle. A plain text cell holds the
                            // empty string that GetValue returns, and every other point gets a
                            // combo box.
                            if ((oItem.ObjectTypeId == 0) && (oItem.ObjectTypeName == ObjectTypeName.AO)
                                || (oItem.ObjectTypeName == ObjectTypeName.DO))
                            {
                                oCell = new DataGridViewTextBoxCell(); // TextBox (READ-ONLY)
                            }
                            else
                            {
                            oCell = new DataGridViewComboBoxCell(); // Combobox(RW)
                            DataGridViewComboBoxCell comboItem = (oCell as DataGridViewComboBoxCell);
                                // The if covers only the foreach. A null SetOfValues leaves an
                                // empty combo list, and GetValue then also returns null for this
                                // cell.
                                if (oItem.SetOfValues != null)
                            foreach (IomPointValueOfSet value in (oJALBERIOGridRow.BoundItem as IomPoint).SetOfValues)
                                        comboItem.Items.Add(value);

                            // The arrow is drawn only as a drop-down button rather than as a full
                            // combo box frame.
                            comboItem.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;

                            }
                            break;
                        case 3: // Physical Channel
                            oCell = new DataGridViewTextBoxCell();
                            break;
                        default:
                            oCell = new DataGridViewTextBoxCell();
                            break;
                    }
                }
            }          
            return oCell; 
        }

        public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // No cell in this grid shows a tooltip.
            return null;
        }

        /// <summary>
        /// Data of Model
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // The result is an object because cells receive strings, a boxed int for the check
            // box, or an entry of SetOfValues for the combo box.
            object sColumnText = null;
            if (oJALBERIOGridRow.BoundItem is IomDevice)
            {
                switch (column)
                {
                    case 0:
                        sColumnText = (oJALBERIOGridRow.BoundItem as IomDevice).Name;
                        break;
                    default:
                        sColumnText = string.Empty;
                        break;
                }              
            }
            else
            {
                if (oJALBERIOGridRow.BoundItem is IomObjects)
                {
                    switch (column)
                    {
                        case 0:
                            // Throws if TypeId is not one of the four keys added by _initData.
                            sColumnText = _objectNameStringHash[(oJALBERIOGridRow.BoundItem as IomObjects).TypeId];
                            break;
                        default:
                            sColumnText = "";
                            break;
                    }
                }
                else
                {
                    if (oJALBERIOGridRow.BoundItem is IomPoint && !(oJALBERIOGridRow.BoundItem is IomPointAttribute))
                    {
                        switch (column)
                        {
                            case 0:
                                sColumnText = (oJALBERIOGridRow.BoundItem as IomPoint).Name;
                                break;
                            case 1: // Use
                                IomPoint oItem = (oJALBERIOGridRow.BoundItem as IomPoint);
                                // The check box cell receives the int 1 or 0, not a bool.
                                sColumnText = (oItem.IsSelected) ? 1 : 0;
                                break;
                            case 2: // Use As
                                // Translate I/O Value to text
                                IomPoint oItem1 = (oJALBERIOGridRow.BoundItem as IomPoint);
                                if ((oItem1.ObjectTypeId == 0) && (oItem1.ObjectTypeName == ObjectTypeName.AO)
                                    || (oItem1.ObjectTypeName == ObjectTypeName.DO))
                                {
                                    sColumnText = string.Empty; 
                                }
                                else
                                {
                                    if (oItem1.SetOfValues != null)
                                        sColumnText = oItem1.SetOfValues[(int)oItem1.Value];
                                }
                                break;
                            case 3: //Physical Channel
                                // Column 3 shows the point's Channel as it is.
                                sColumnText = (oJALBERIOGridRow.BoundItem as IomPoint).Channel;
                                break;
                            default:
                                sColumnText = "";
                                break;
                        }
                    }
                }
            }           
            return sColumnText;
        }

        public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // While a refresh is in progress, a nested call to RefreshRow does no work. The flag
            // is cleared after the body whether or not the work ran.
            if (m_isUpdating == false)
            {
                m_isUpdating = true;
                if (oJALBERIOGridRow.BoundItem is IomPoint && !(oJALBERIOGridRow.BoundItem is IomPointAttribute))
                {
                    IomPoint item = oJALBERIOGridRow.BoundItem as IomPoint;
                    // Only UI and DI images depend on Value in _getHwPointImage, so only their
                    // icon is redrawn. The AO and DO images never change.
                    if (item.ObjectTypeName == ObjectTypeName.UI || item.ObjectTypeName == ObjectTypeName.DI)
                    {
                        DataGridViewCell cell = oJALBERIOGridRow.Cells[0];
                        JALBERIOTreeGridCell gridCell = cell as JALBERIOTreeGridCell;
                        // Cell 0 of a point row is the JALBERIOTreeGridCell that GetGridCell
                        // creates. Any other cell type makes gridCell null here.
                        gridCell.ItemImage = _getHwPointImage(item) as Image;
                    }
                }
                // Only the Use column is rebuilt. For device and group rows this replaces column 1
                // with a fresh text box holding an empty string.
                RefreshCell(oJALBERIOGridRow, 1);
            }
            m_isUpdating = false;
        }

        public void RefreshCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // A null cell, as returned for attribute rows, leaves the row untouched.
            DataGridViewCell oNewCell = GetGridCell(oJALBERIOGridRow, column);
            if (oNewCell == null) return;
            // The new cell is placed in the row first, so the style, read-only flag and value
            // below land on the cell actually shown.
            oJALBERIOGridRow.Cells[column] = oNewCell;
            JALBERIOGridCellStyle oStyle = GetCellStyle(oJALBERIOGridRow, column);
            oJALBERIOGridRow.Cells[column].Style = oStyle;
            // ReadOnly is copied from the style onto the cell explicitly, since the cell has its
            // own ReadOnly property.
            oJALBERIOGridRow.Cells[column].ReadOnly = oStyle.ReadOnly;
            object oValue = GetValue(oJALBERIOGridRow, column);
            oJALBERIOGridRow.Cells[column].Value = oValue;
        }

        #endregion ITableModel Member

        #region Private Methods

        /// <summary>
        /// Guard flag shared by RefreshRow. It is protected, so derived models can read or set it.
        /// </summary>
        protected bool m_isUpdating = false;

        private void _initData()
        {
            // Dictionary.Add throws on a duplicate key, so this method can run only once per
            // instance, as it does from the constructor.
            _objectNameStringHash.Add(ObjectTypeName.UI, K_UNIVERSAL_INPUT); 
            _objectNameStringHash.Add(ObjectTypeName.DI, K_DIGITAL_INPUT); 
            _objectNameStringHash.Add(ObjectTypeName.AO, K_ANALOG_OUTPUT); 
            _objectNameStringHash.Add(ObjectTypeName.DO, K_DIGITAL_OUTPUT); 
        }

        private Image _getHwPointImage(IomPoint point)
        {
            // Image 0 is the fallback for any type other than the four handled below.
            Image image = _imgTree.Images[0];

            // The switch compares the enum member's name as a string, so renaming a member of
            // ObjectTypeName silently sends it to the fallback image.
            switch (point.ObjectTypeName.ToString())
            {
                case "UI":
                    // UI points use image 1 when Value is 0 and image 2 otherwise. DI points use
                    // image 2 when Value is 0 and image 3 otherwise, so image 2 is shared by both
                    // types.
                    if (point.Value == 0)
                        image = _imgTree.Images[1];
                    else
                        image = _imgTree.Images[2];
                    break;
                case "DI":
                    if (point.Value == 0)
                        image = _imgTree.Images[2];
                    else
                        image = _imgTree.Images[3];
                    break; 
                case "AO":
                    // AO and DO images ignore Value, which is why RefreshRow skips them.
                    image = _imgTree.Images[4];
                    break;
                case "DO":
                    image = _imgTree.Images[5];
                    break;
            }
            return image; 
        }
        #endregion Private Methods
    }
}
