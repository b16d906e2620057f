/*
 * Tells the grid how to render each property row: two columns, the property name and its value.
 * For the value column, it picks a cell kind from the property's commissioning UI type: combo box,
 * check box, numeric box or text box. Numeric cells for a few identifiers come from factory
 * methods keyed by identifier, and these set the allowed range from the object type or fixed
 * limits. Editability and colours come from the property's editable flag and the row's disabled
 * state. The registries for numeric limits and tree-cell identifiers are filled once, in the
 * constructor.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;
using System.Resources;
using System.Drawing;
using JALBERIO.BACnet.Core;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
    /// <summary>
    /// 
    /// </summary>
    public class UIGridTableModel : JALBERIO.UI.UserControls.TableDataGridView.ITableModel
    {

        /// <summary>
        /// A factory that builds a range-limited numeric cell for the current object. It returns
        /// null when it has no range for that object.
        /// </summary>
        delegate DataGridViewNumericCell MakeNumericCellCallBack(ICommProObject obj);

        /// <summary>
        /// 
        /// </summary>
        /// <param name="UICommProObjectView"></param>
        public UIGridTableModel(UICommProObjectView UICommProObjectView)
        {
            // _registerCallback uses Dictionary.Add, which throws on a duplicate key. It must
            // therefore run only once per instance, as it does here.
            _limitsRegistry = new Dictionary<eBACnetPropertyIdentifier, MakeNumericCellCallBack>();
            _UICommProObjectView = UICommProObjectView;
            _registerCallback();
        }

        /// <summary>
        /// 
        /// </summary>
        private const Int32 kColumnsNumber = 2;

        /// <summary>
        /// 
        /// </summary>
        private const Int32 kColumnsWidth = 150;

        /// <summary>
        /// 
        /// </summary>
        private UICommProObjectView _UICommProObjectView;

        /// <summary>
        /// 
        /// </summary>
        private Dictionary<eBACnetPropertyIdentifier, MakeNumericCellCallBack> _limitsRegistry = new Dictionary<eBACnetPropertyIdentifier, MakeNumericCellCallBack>();

        /// <summary>
        /// 
        /// </summary>
        private List<eBACnetPropertyIdentifier> _treeViewPropertySupported = new List<eBACnetPropertyIdentifier>();


        /// <summary>
        /// refresh this row to current value in the model
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
        }

        /// <summary>
        /// Obtient le nombre de colonnes du modele de donnees
        /// </summary>
        /// <returns></returns>
        public Int32 GetColumnCount() {
            // GetColumnWidth gives both columns the same fixed width.
            return kColumnsNumber;
        }

        /// <summary>
        /// Obtient le nom de la colonne
        /// </summary>
        /// <param name="column"></param>
        /// <returns></returns>
        public Object GetColumnHeader(int column) {
            // Any column other than 0 or 1 gets a null header. The grid hides column headers
            // anyway.
            String text = null;
            switch (column)
            {
                case 0:
                    text = "Property identifier";
                    break;
                case 1:
                    text = "Value";
                    break;
            }
            return text;
        }

        /// <summary>
        /// Obtient la largeur de la colonne
        /// </summary>
        /// <param name="column"></param>
        /// <returns></returns>
        public Int32 GetColumnWidth(Int32 column) {
            // An unknown column gets width 0.
            int width = 0;
            switch (column)
            {
                case 0:
                    width = kColumnsWidth;
                    break;
                case 1:
                    width = kColumnsWidth;
                    break;
            }
            return width;
        }

        /// <summary>
        /// Obtient la valeur de la cellule
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public Object GetValue(JALBERIOGridRow oJALBERIOGridRow, Int32 column) {
            // Rows not bound to a UIBaseRowData give null. Column 1 calls the virtual Value(), so
            // child rows show only their own element of the shared value.
            Object value = null;
            UIBaseRowData oUIBaseRowData = oJALBERIOGridRow.BoundItem as UIBaseRowData;
            if (oUIBaseRowData != null )
            {
                switch (column)
                {
                    case 0:
                        string propName = oUIBaseRowData.PropertyName();
                        if (oUIBaseRowData.BACnetProperty.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.ObjectInstanceNumber)
                        {
                            propName = "ObjectInstance";
                        }
                        value = propName;
                        break;
                    case 1:
                        value = oUIBaseRowData.Value();
                        break;
                }
            }
            return value;
        }

        /// <summary>
        /// Column 0 is always gray and read-only. Column 1 depends on the row's data and state.
        /// </summary>
        public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            Object oRow = oJALBERIOGridRow.BoundItem;
            BACnetGridRow row = oJALBERIOGridRow as BACnetGridRow;
            JALBERIOGridCellStyle style = new JALBERIOGridCellStyle();
            Font valueFont = new Font("Verdana", 8f, FontStyle.Regular);
            switch (column)
            {
                case 0:
                    style.ForeColor = Color.Black;
                    style.BackColor = Color.LightGray;
                    style.SelectionBackColor = Color.LightGray;
                    style.SelectionForeColor = Color.Black;
                    style.ReadOnly = true;
                    break;
                case 1:
                    // Despite its name, isEditable holds true when the value cell must be
                    // read-only. That is the case when the property is not editable, or the row is
                    // disabled whatever the property allows. Such cells are light gray. The rest
                    // are white and editable.
                    bool isEditable = !row.UIBaseRowData.BACnetProperty.CommissioningQualifiers.IsEditable;
                    if (row.DisableRow)
                    {
                        isEditable = true;
                    }
                    style.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    style.BackColor = isEditable ? Color.LightGray : Color.White;
                    style.ReadOnly = isEditable;
                    break;
            }
            style.Font = valueFont;
            return style;
        }

        /// <summary>
        /// Obtient la cellule DataGridView
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // The cell kind depends on the column and the property's UI type, not on the current
            // value.
            DataGridViewCell cell = null;
            BACnetGridRow row = oJALBERIOGridRow as BACnetGridRow;
            UIBaseRowData data = row.BoundItem as UIBaseRowData;
            BACnetPropertyUIType type = data.BACnetProperty.CommissioningQualifiers.UIType;
            switch (column)
            {
                case 0:
                    // the property identifier
                    BACnetProperty bacnetPropertyIdentifier = data.BACnetProperty;
                    // Only identifiers listed in _treeViewPropertySupported get a tree cell, using
                    // the row data's image. For example, Priority Array can show its elements as
                    // child rows under it.
                    if (_isTreeViewSupported((eBACnetPropertyIdentifier)bacnetPropertyIdentifier.BACnetPropertyIdentifier))
                    {
                        cell = new JALBERIOTreeGridCell(data.Image);
                    }
                    else
                    {
                        cell = new DataGridViewTextBoxCell();
                    }
                    break;
                case 1:
                    // the value
                    switch (type)
                    {
                        // Enumeration rows fill the combo box from their own text list. Other rows
                        // ask the converter for the list that belongs to the current object. A
                        // null list leaves the combo box empty.
                        case BACnetPropertyUIType.LIST:
                            BACnetProperty bacnetProperty = data.BACnetProperty;
                            UIPropertyTableConverter converter = UIPropertyTableConverter.Instance();

                            DataGridViewComboBoxCell combobox = new DataGridViewComboBoxCell();

                            if (data is UIEnumRowData )
                            {
                                UIEnumRowData item = data as UIEnumRowData;
                                combobox.Items.AddRange(item.GetEnumsString().ToArray());
                            }
                            else
                            {

                                string[] enumValues = converter.GetUIFormatValuesList(_UICommProObjectView.GetCommProObject(),  bacnetProperty );
                                if (enumValues != null)
                                {
                                    combobox.Items.AddRange(enumValues);
                                }
                            }

                            cell = combobox;
                            break;
                        case BACnetPropertyUIType.CHECK:
                            cell = new JALBERIOCheckBoxCell();
                            break;
                        case BACnetPropertyUIType.NUMERICBOX:
                            // A registered factory can give a range-limited cell. When none is
                            // registered, or the factory returns null for this object type, the
                            // cell falls back to an unsigned-integer cell with no range set here.
                            DataGridViewNumericCell cellValue = _makeNumericCell(_UICommProObjectView.GetCommProObject(), data.BACnetProperty);
                            if (cellValue != null)
                            {
                                cell = cellValue;
                                break;
                            }

                            cell = new DataGridViewNumericCell(typeof(uint));
                            break;
                        case BACnetPropertyUIType.BUTTON:
                        case BACnetPropertyUIType.TEXTBOX:
                        default:
                            cell = new DataGridViewTextBoxCell();
                            break;
                    }
                    break;
            }
            return cell;
        }


        /// <summary>
        /// Obtient le menu contextuel
        /// </summary>
        /// <param name="oJALBERIOGridRow"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, Int32 column) {
            // No row or column gets a menu or tooltip from the model. The right-click menu is
            // built in BACnetGridView instead.
            ContextMenuStrip menu = null;
            return menu;
        }

        public String GetToolTip(JALBERIOGridRow oJALBERIOGridRow, Int32 column) {
            String toolTip = null;
            return toolTip;
        }

        private bool _isTreeViewSupported(eBACnetPropertyIdentifier p )
        {
            return _treeViewPropertySupported.Contains(p);
        }
        
        /// <summary>
        /// 
        /// </summary>
        private void _registerCallback()
        {
            // Exactly four identifiers have numeric-range factories. Every other NUMERICBOX
            // property uses the default cell.
            _limitsRegistry.Add(eBACnetPropertyIdentifier.MaxMasters, 
                                                                                          new MakeNumericCellCallBack(_makeMaxMasterCell) );
           _limitsRegistry.Add(eBACnetPropertyIdentifier.MaxInfoFrames, 
                                                                                          new MakeNumericCellCallBack(_makeMaxInfoFrameCell) );
            _limitsRegistry.Add(eBACnetPropertyIdentifier.PresentValue, 
                                                                                          new MakeNumericCellCallBack(_makePresentValueCell) );
            _limitsRegistry.Add(eBACnetPropertyIdentifier.COV_Increment, 
                                                                                            new MakeNumericCellCallBack(_makeConIncrementCell) );
            // These identifiers are shown with a tree cell in column 0.
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.StatusFlags);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.AckRequired);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.AckedTransition);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.EventEnable);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.EventTimeStamps);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.Priority);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.PriorityArray);
            _treeViewPropertySupported.Add(eBACnetPropertyIdentifier.StateText);
        }

        /// <summary>
        /// An identifier missing from the registry leaves the callback null, so the method returns
        /// null.
        /// </summary>
        private DataGridViewNumericCell _makeNumericCell(ICommProObject obj, BACnetProperty property)
        {
            DataGridViewNumericCell cell = null;
            MakeNumericCellCallBack numericCellCallBack = null;
            _limitsRegistry.TryGetValue((eBACnetPropertyIdentifier)property.BACnetPropertyIdentifier, 
                                                                                                    out  numericCellCallBack);
            if ( numericCellCallBack != null)
            {
                cell = numericCellCallBack(obj);
            }
           return cell;
        }

        /// <summary>
        /// Analog objects (AI, AO, AV) get a float cell over the full float range. MSV and BV get
        /// unsigned limits. Any other object type gets null.
        /// </summary>
        private DataGridViewNumericCell _makePresentValueCell(ICommProObject obj)
        {
            DataGridViewNumericCell cell = null;
            if (obj.Type() == eBACnetObjectTypes.AI ||
                obj.Type() == eBACnetObjectTypes.AO ||
                obj.Type() == eBACnetObjectTypes.AV)
            {
                cell = new DataGridViewNumericCell(typeof(float));
                cell.MinimumValue = float.MinValue;
                cell.MaximumValue = float.MaxValue;
            }
            else if (obj.Type() == eBACnetObjectTypes.MSV)
            {
                // The upper limit is the object's Number Of States, so an MSV with "3" accepts 0
                // through 3. A non-numeric Number Of States makes Convert.ToUInt32 throw.
                cell = new DataGridViewNumericCell(typeof(uint));
                cell.MinimumValue = 0;
                cell.MaximumValue = Convert.ToUInt32(obj[eBACnetPropertyIdentifier.NumberOfStates].Value)  ;
            }
            else if (obj.Type() == eBACnetObjectTypes.BV)
            {
                // A binary value accepts only 0 or 1.
                cell = new DataGridViewNumericCell(typeof(uint));
                cell.MinimumValue = 0;
                cell.MaximumValue = 1;
            }
            return cell;
        }

        /// <summary>
        /// Max Masters is limited to 1 through 127.
        /// </summary>
        private DataGridViewNumericCell _makeMaxMasterCell(ICommProObject obj)
        {
            DataGridViewNumericCell cell = null;
            cell = new DataGridViewNumericCell(typeof(uint));
            cell.MaximumValue = 127;
            cell.MinimumValue = 1;
            return cell;
        }


        /// <summary>
        /// COV Increment accepts any float from 0 up to float.MaxValue.
        /// </summary>
        private DataGridViewNumericCell _makeConIncrementCell(ICommProObject obj)
        {
            DataGridViewNumericCell cell = null;
            cell = new DataGridViewNumericCell(typeof(float));
            cell.MaximumValue = float.MaxValue;
            cell.MinimumValue = 0;
            return cell;
        }

        /// <summary>
        /// Max Info Frames accepts any unsigned value from 1 upward.
        /// </summary>
        private DataGridViewNumericCell _makeMaxInfoFrameCell(ICommProObject obj)
        {
            DataGridViewNumericCell cell = null;
            cell = new DataGridViewNumericCell(typeof(uint));
            cell.MaximumValue = uint.MaxValue;
            cell.MinimumValue = 1;
            return cell;
        }
    }
}
