/*
 * Feeds a two-column property grid (name, value) for the BACnet object bound to the row chosen in
 * a separate objects grid, and turns edits made in that grid into calls on delegates the owner
 * supplies. ShowProperties rebuilds the whole row tree from the object's visible design
 * properties. The grid then asks the ITableModel members for each row's cell type, style and
 * value, and all of them find the owning property by climbing to the top-level row. Value edits,
 * combo picks and selection-button clicks go out through the delegates, and most paths end by
 * rebuilding the rows so the grid shows the property as changed. SelectedUIObject must be called,
 * and all five delegates assigned, before rows are shown or grid events arrive.
 */
using System;
using System.Collections.Generic;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.UI.DataGridViewCells;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.UI.Controls;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FX.Profiles;
namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// Serves as the ITableModel of the grid passed to the constructor: the grid holds the rows,
    /// and this class decides how each row looks and what it shows. It keeps no copy of property
    /// values between calls; every value is read again from the bound property.
    /// </summary>
    internal class UIBACnetPropertiesManager : ITableModel
    {
        /// <summary>
        /// Text value to display when the value of the property is undefined
        /// </summary>
        private const string UNDEFINED_DISPLAY_TEXT_VALUE = "-";
        /// <summary>
        /// Text value to display for boolean properties when the value of the property is undefined
        /// </summary>
        private const string UNDEFINED_DISPLAY_CHECK_VALUE = "0";

        /// <summary>
        /// These label strings are the bound items of the child rows that ShowProperties adds.
        /// GetValue also matches LABEL_TIME_DELAY by comparing a row's ToString, so renaming a
        /// label changes both the display text and that match.
        /// </summary>
        private const string LABEL_APP_OVERRIDE = "Application override";
        private const string LABEL_COMMANDABLE = "Commandable";
        private const string LABEL_ENABLED = "Enabled";
        private const string LABEL_VALUE = "Value";
        private const string LABEL_TIME_DELAY = "Time Delay";
        private const string LABEL_LIST_VALUES = "List of Values";
        /// <summary>
        /// The _grd BA cnet properties
        /// </summary>
        private JALBERIOGrid _grdBACnetProperties = null;
        /// <summary>
        /// The _selected UI object
        /// </summary>
        private JALBERIOGridRow _selectedUIObject = null;
        
        /// <summary>
        /// Callbacks the owner assigns. None of them is checked for null before it is invoked, here
        /// or in GetCellStyle and GetGridCell, so all five must be set before the grid raises
        /// events or builds cells.
        /// </summary>
        public AssociateProperty AssociateProperty;
        public ChangePropertyValue ChangePropertyValue;
        public ChangePropertyState ChangePropertyState;
        public HasFatherObject HasFatherObject;
        public IsAlternateSchedule IsAlternateSchedule;


        /// <summary>
        /// Initializes a new instance of the <see cref="UIBACnetPropertiesManager"/> class.
        /// </summary>
        /// <param name="grdBACnetProperties">The GRD BA cnet properties.</param>
        internal UIBACnetPropertiesManager(JALBERIOGrid grdBACnetProperties)
        {
            // Kept for the object's lifetime; every handler and model method reaches rows, cells
            // and the inner DataGridView through this reference.
            _grdBACnetProperties = grdBACnetProperties;

            // Handlers are attached once, here, and are never detached, so each manager created on
            // the same grid adds its own set of handlers.
            _associateEvents();
        }

        /// <summary>
        /// Grds the B acnet properties_ on cell value changed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="JALBERIO.JALBERIOGridCellEventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_OnCellValueChanged(object sender, JALBERIOGridCellEventArgs e)
        {
            JALBERIOGridRow oRow = null;
            JALBERIOGridRow oParent = null;
            FXBACnetProperty bacProp = null;
            string sValue = string.Empty;
            bool bAppOverride = false;

            // BoundRow is either a top-level row bound to an FXBACnetProperty or one of the child
            // rows ShowProperties adds, bound to a label string or an IState. _retriveProperty
            // maps both kinds to the owning top-level property.
            oRow = (JALBERIOGridRow)e.BoundRow;
            sValue = e.Value.ToString();

            bacProp = _retriveProperty(oRow);
            // For string-typed values, Min holds the shortest allowed length. With Min "1", an
            // emptied text cell has length 0, which is less than 1, so the edit is rolled back and
            // nothing is forwarded.
            if(bacProp.Value.Type == typeof(string) && System.Convert.ToInt32(bacProp.Value.Min) > sValue.Length)
            {
                _grdBACnetProperties.Rollback();
                return;
            }
            // Only top-level rows are bound to the property itself; child rows fall through to the
            // else branch.
            if (oRow.BoundItem is FXBACnetProperty)
            {
                DataGridViewCell oBoundCell = ((DataGridViewRow)oRow).Cells[1];
                // Selection-button cells are handled in OnSelectionCellButtonClick and combo cells
                // in OnCellPreValidating, so only plain typed values are forwarded from here.
                if (!(oBoundCell is JALBERIOSelectionCell) && !(oBoundCell is DataGridViewComboBoxCell))
                {
                    // The current ApplicationOverride flag is sent along with the new value so
                    // that editing a device property's value leaves its override state unchanged.
                    if (oRow.BoundItem is IFXBACnetDeviceProperty)
                    {
                        bAppOverride = (oRow.BoundItem as IFXBACnetDeviceProperty).ApplicationOverride;
                    }
                    // The root-row path does not rebuild the property rows; only the objects-grid
                    // cell below is refreshed.
                    this.ChangePropertyValue(oRow, sValue, bAppOverride);
                    // The object's row in the objects grid shows its name again, as a typed
                    // ObjectName changes it; the objects grid renames the object through its handler.
                    _selectedUIObject.Cells[0].Value = (_selectedUIObject.BoundItem as IFXBACnetObject).Name;
                }
            }
            else
            {
                // A child row changes its parent property: either a state entry of a states
                // property, or the check box that ShowProperties hangs under device and
                // commandable properties.
                oParent = oRow.ParentNode;
                // For check rows the parent's current value is resent unchanged, and the check
                // value becomes the flag: Convert.ToInt32 gives 1 (or -1) for checked and 0 for
                // unchecked, and negating it keeps non-zero as true, so 1 becomes true and 0
                // becomes false.
                if (bacProp is IFXBACnetStatesProperty)
                    this.ChangePropertyState(oParent, sValue, (IState)oRow.BoundItem);
                else
                    this.ChangePropertyValue(oParent, (oParent.BoundItem as FXBACnetProperty).Value.Value, Convert.ToBoolean(-Convert.ToInt32(e.Value)));
                // The rows are rebuilt because a changed flag can alter other rows' read-only
                // state and grey background.
                this.ShowProperties();
            }
        }

        /// <summary>
        /// Grds the B acnet properties_ on selection cell button click.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="JALBERIO.JALBERIOGridCellEventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_OnSelectionCellButtonClick(object sender, JALBERIOGridCellEventArgs e)
        {
            // The sender is not used; the cell is read straight from the grid so that its current
            // ButtonState is visible.
            JALBERIOSelectionCell oSelectableCell = (JALBERIOSelectionCell)_grdBACnetProperties.Rows[e.RowIndex].Cells[e.ColumnIndex];
            // GetGridCell disables the button once an item is linked while the parent object
            // exists and is not an alternate schedule, so clicks on such cells are ignored.
            if (oSelectableCell.ButtonState == System.Windows.Forms.VisualStyles.PushButtonState.Normal)
            {
                this.AssociateProperty(e.BoundRow);
                this.ShowProperties();
            }
        }

        /// <summary>
        /// Grds the B acnet properties_ on cell pre validating.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="JALBERIO.JALBERIOGridCellEventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_OnCellPreValidating(object sender, JALBERIOGridCellEventArgs e)
        {
            JALBERIOGridRow oRow = null;
            string sValue = null;
            FXBACnetProperty bacProp = null;
            DataGridViewComboBoxCell comboCell = null;

            // bacProp is the top-level property even when the edited row is a child, because
            // _getValueToDisplay below switches on its identifier.
            oRow = (JALBERIOGridRow)e.BoundRow;
            bacProp = _retriveProperty(oRow);

            sValue = e.Value.ToString();
            // Only list-type values get a combo cell (see GetGridCell), so this handler acts only
            // for them.
            comboCell = ((DataGridViewRow)e.BoundRow).Cells[1] as DataGridViewComboBoxCell;
            if (comboCell != null)
            {
                // The combo holds display names; the two-argument _getValueToDisplay turns the
                // picked name back into the stored form, for example an enum name into its number
                // as a string. The override flag is always passed as false on this path.
                this.ChangePropertyValue(oRow, _getValueToDisplay(sValue, bacProp), false);
                // If the picked text equals what the cell already holds, nothing changed and no
                // rebuild is queued.
                if (sValue != ((DataGridViewRow)oRow).Cells[1].Value.ToString())
                {
                    // The rebuild ends the edit, and Mono then disposes the list: it runs once the list has handled
                    // the key or click that picked the value.
                    _grdBACnetProperties.BeginInvoke(new MethodInvoker(this.ShowProperties));
                }
            }
        }

        /// <summary>
        /// Grds the B acnet properties_ on grid resize.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_OnGridResize(object sender, EventArgs e)
        {
            // The width is split evenly with integer division, so a 301-pixel grid with two
            // columns gives 150 each and the leftover pixel stays unused. MinimumWidth is set too,
            // so the user cannot drag a column narrower than its share.
            DataGridView oDataGrid = (DataGridView)sender;
            // Algo for adaptative columns
            int iNewWidth = oDataGrid.Width / oDataGrid.Columns.Count;
            foreach (DataGridViewColumn oColumn in oDataGrid.Columns)
            {
                oColumn.MinimumWidth = iNewWidth;
                oColumn.Width = iNewWidth;
            }
        }

        /// <summary>
        /// Handles the EditingControlShowing event of the grdBACnetProperties control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.DataGridViewEditingControlShowingEventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Runs each time a cell editor is shown, so Escape and Return typed inside the editor
            // reach the key handler below.
            e.Control.PreviewKeyDown += new PreviewKeyDownEventHandler(grdBACnetProperties_PreviewKeyDown);
        }

        /// <summary>
        /// Grds the B acnet properties_ preview key down.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.PreviewKeyDownEventArgs"/> instance containing the event data.</param>
        private void grdBACnetProperties_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            DataGridViewCell currentCell = null;
            // Column 1 is the value column, matching the Cells[1] lookups elsewhere in this class.
            int VALUE_EDITION_COLUMN = 1;

            currentCell = _grdBACnetProperties.CurrentCell;
            // Escape rolls back the pending edit and then validates so the restored value is
            // committed; Return only validates, which commits the typed value. Keys in other
            // columns are ignored.
            if (currentCell.ColumnIndex == VALUE_EDITION_COLUMN && e.KeyCode == Keys.Escape)
            {
                _grdBACnetProperties.Rollback();
                _grdBACnetProperties.Validate();
            }
            else
            {
                if (currentCell.ColumnIndex == VALUE_EDITION_COLUMN && e.KeyCode == Keys.Return)
                    _grdBACnetProperties.Validate();
            }

        }

        /// <summary>
        /// Sets the selected UI object.
        /// </summary>
        /// <param name="selectedUIObject">The selected UI object.</param>
        internal void SelectedUIObject(JALBERIOGridRow selectedUIObject)
        {
            // Only stores the row; the caller runs ShowProperties to display it.
            _selectedUIObject = selectedUIObject;
        }

        /// <summary>
        /// Shows the properties.
        /// </summary>
        internal void ShowProperties()
        {
            JALBERIOGridRow oBACRow = null;
            JALBERIOGridRow oStateRow = null;
            List<JALBERIOGridRow> lstRow = null;
            // A selected row whose bound item is not an IFXBACnetObject yields null here, which
            // leaves the grid empty and greyed.
            IFXBACnetObject bacCtrl = _selectedUIObject.BoundItem as IFXBACnetObject;
            // Every call rebuilds from scratch, so child rows never outlive a refresh and their
            // expanded state follows the ShowChildrenNodes calls below.
            _grdBACnetProperties.RemoveAllRows();

            if (bacCtrl == null)
                _enableColumns(false);
            else
            {
                _enableColumns(true);
                lstRow = new List<JALBERIOGridRow>();
                // Properties hidden by their design qualifiers get no row at all; the rest keep
                // the order of DesignProperties.
                foreach (FXBACnetProperty bacProp in bacCtrl.DesignProperties)
                    if (bacProp.DesignQualifiers.IsVisible)
                    {
                        oBACRow = new JALBERIOGridRow(null, bacProp);
                        oStateRow = null;
                        lstRow.Add(oBACRow);
                        // The branches are tested in this order, so a property matching more than
                        // one interface gets only the first matching child layout: device check,
                        // then commandable check, then states.
                        if (bacProp is IFXBACnetDeviceProperty)
                        {
                            // COV_Increment labels its override check "Enabled"; every other
                            // device property labels the same flag "Application override". Both
                            // child rows show and edit the parent's ApplicationOverride.
                            if (bacProp.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.COV_Increment)
                                oStateRow = new JALBERIOGridRow(oBACRow, LABEL_ENABLED);
                            else
                                oStateRow = new JALBERIOGridRow(oBACRow, LABEL_APP_OVERRIDE);
                        }
                        else
                            if (bacProp is IFXSwBACnetItemProperty)
                                oStateRow = new JALBERIOGridRow(oBACRow, LABEL_COMMANDABLE);
                            else
                                if (bacProp is IFXBACnetStatesProperty)
                                {
                                    // Event-parameter properties get two fixed children, "Time
                                    // Delay" and "List of Values". oBACRow is then moved to the
                                    // "List of Values" row, so the state rows added below become
                                    // its children, two levels under the property row.
                                    if (bacProp is IFXBACnetEventParamsProperty)
                                    {
                                        oStateRow = new JALBERIOGridRow(oBACRow, LABEL_TIME_DELAY);
                                        lstRow.Add(oStateRow);
                                        oStateRow = new JALBERIOGridRow(oBACRow, LABEL_LIST_VALUES);
                                        lstRow.Add(oStateRow);
                                        oBACRow.ShowChildrenNodes();
                                        // The top-level row was expanded just above, because the
                                        // ShowChildrenNodes call at the end of the loop now
                                        // reaches only the "List of Values" row.
                                        oBACRow = oStateRow;
                                        oStateRow = null;
                                    }


                                    // States are listed as rows only when the value is not shown
                                    // as a combo list. A null list adds no state rows.
                                    List<IState> states = ((IFXBACnetStatesProperty)bacProp).States;
                                    if (states != null && bacProp.DesignQualifiers.UIType != BACnetPropertyUIType.LIST)
                                    {
                                        foreach (IState bacState in states)
                                            lstRow.Add(new JALBERIOGridRow(oBACRow, bacState));
                                    }
                                }

                        // For states properties oStateRow is null here, so only device and
                        // commandable properties add a single check row.
                        if (oStateRow != null)
                        {
                            lstRow.Add(oStateRow);
                        }
                        // Expands whichever row oBACRow now points to, so child rows are visible
                        // as soon as the grid is filled.
                        oBACRow.ShowChildrenNodes();
                    }
                // All rows are handed to the grid in one call, in parent-before-child order.
                _grdBACnetProperties.AddRow(lstRow);
            }
        }

        /// <summary>
        /// _associates the events.
        /// </summary>
        private void _associateEvents()
        {
            // The edit-control hook goes on InnerGrid, the underlying DataGridView, because the
            // grid's own events do not include it.
            _grdBACnetProperties.OnCellValueChanged += new JALBERIOGridCellEventHandler(grdBACnetProperties_OnCellValueChanged);
            _grdBACnetProperties.OnCellPreValidating += new JALBERIOGridCellEventHandler(grdBACnetProperties_OnCellPreValidating);
            _grdBACnetProperties.OnSelectionCellButtonClick += new JALBERIOGridCellEventHandler(grdBACnetProperties_OnSelectionCellButtonClick);
            _grdBACnetProperties.OnGridResize += new EventHandler(grdBACnetProperties_OnGridResize);
            _grdBACnetProperties.InnerGrid.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(grdBACnetProperties_EditingControlShowing);
        }

        /// <summary>
        /// _configures the header cell.
        /// </summary>
        /// <param name="headerCell">The header cell.</param>
        private void _configureHeaderCell(DataGridViewColumnHeaderCell headerCell)
        {
            // Header cells use the same Verdana 8 font as body cells, centred; GetColumnWidth
            // applies this to each column.
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            oCellStyle.Font = new Font("Verdana", 8.0F, FontStyle.Regular);
            headerCell.Style = oCellStyle;
        }

        /// <summary>
        /// _gets the image.
        /// </summary>
        /// <param name="bacProp">The BAC prop.</param>
        /// <returns></returns>
        private Image _getImage(FXBACnetProperty bacProp)
        {
            Image oImage = null;

            // Item properties show the icon of the linked network item, or of the item an event
            // relates to. Object properties show the icon of the linked object's type. Anything
            // else gets null, and the cell then shows no image.
            if (bacProp is IFXBACnetItemProperty)
            {
                IFXBACnetItem bacItem = ((IFXBACnetItemProperty)bacProp).Item;
                if(bacItem != null)
                { 
                    // A linked item that is neither a network item nor an event leaves oImage
                    // null.
                    if (bacItem is IFXBACnetNetworkItem)
                        oImage = UIBACnetResManager.RetriveImage(bacItem);
                    else
                        if (bacItem is IFXBACnetEvent)
                            oImage = UIBACnetResManager.RetriveImage(((IFXBACnetEvent)bacItem).RelatedItem);
                }
            }
            else
                if (bacProp is IFXBACnetObjectProperty)
                {
                    IFXBACnetObject oBacCtrl = ((IFXBACnetObjectProperty)bacProp).BACnetObject;
                    if (oBacCtrl != null)
                    {
                        // The icon is looked up by the object type's name rather than by the
                        // object itself.
                        oImage = UIBACnetResManager.RetriveImage(oBacCtrl.Type.ToString());
                    }
                }

            return oImage;
        }

        /// <summary>
        /// Gets the value to display.
        /// </summary>
        /// <param name="fxBacProp">The fx bac prop.</param>
        /// <returns></returns>
        private string _getValueToDisplay(FXBACnetProperty fxBacProp)
        {
            string sValue = string.Empty;
            // The stored value is a string. Both branches below turn it into the text shown in the
            // cell, and for check cells into "0" or "1", which GetValue converts to an int.
            eBACnetPropertyIdentifier eBacId = (eBACnetPropertyIdentifier)fxBacProp.BACnetPropertyIdentifier;

            bool bUndefinedValue = _isUndefinedValue(fxBacProp);
            // An unmapped object still shows its identity (identifier, name, type); its check
            // properties show unchecked and everything else shows "-".
            if (bUndefinedValue)
            {
                switch (eBacId)
                {
                    case eBACnetPropertyIdentifier.ObjectIdentifier:
                    case eBACnetPropertyIdentifier.ObjectName:
                        sValue = fxBacProp.Value.Value;
                        break;
                    case eBACnetPropertyIdentifier.ObjectType:
                        // The stored number is converted to the matching eBACnetObjectTypes member
                        // name and upper-cased, both here and in the defined branch.
                        sValue = Enum.GetName(typeof(eBACnetObjectTypes), Convert.ToInt32(fxBacProp.Value.Value)).ToUpper().ToString();
                        break;
                    case eBACnetPropertyIdentifier.OutOfService: 
                    case eBACnetPropertyIdentifier.Polarity:
                    case eBACnetPropertyIdentifier.Reliability:
                        // These three properties use check cells, so they get "0" rather than "-"
                        // for their check value.
                        sValue = "0";
                        break;
                    default:
                        sValue = UNDEFINED_DISPLAY_TEXT_VALUE;
                        break;
                }
            }
            else
            {
                switch (eBacId)
                {
                    #region Misc properties
                    // These cases store an enum number as text and display the member name with
                    // that number. The combo lists from _getValuesToDisplay offer the same names,
                    // and the two-argument _getValueToDisplay maps a picked name back.
                    case eBACnetPropertyIdentifier.AckRequired:
                        sValue = Enum.GetName(typeof(eBACnetAckRequired), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.EventEnable:
                        sValue = Enum.GetName(typeof(eBACnetEventEnable), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.NotifyType:
                        sValue = Enum.GetName(typeof(eBACnetNotifyType), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.VendorIdentifier:
                        sValue = Enum.GetName(typeof(eBACnetVendorIdentifier), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.WeeklySchedule:
                        sValue = Enum.GetName(typeof(eBACnetCalendarType), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.CharSet:
                        sValue = Enum.GetName(typeof(eBACnetFxCharSet), Convert.ToInt32(fxBacProp.Value.Value));
                        break;
                    case eBACnetPropertyIdentifier.ObjectType:
                        sValue = Enum.GetName(typeof(eBACnetObjectTypes), Convert.ToInt32(fxBacProp.Value.Value)).ToUpper().ToString();
                        break;
                    case eBACnetPropertyIdentifier.Units:
                        // Units are read from the unit object rather than from the stored string;
                        // with no unit set, "-" is shown.
                        if (((IFXBACnetUoMProperty)fxBacProp).BACnetUnit != null)
                            sValue = ((IBaseUnit)((IFXBACnetUoMProperty)fxBacProp).BACnetUnit).Description;
                        else
                            sValue = UNDEFINED_DISPLAY_TEXT_VALUE;
                        break;
                    #endregion
                    case eBACnetPropertyIdentifier.RelinquishDefault:
                        // The stored text is compared with float.NaN formatted as a string, so a
                        // relinquish default saved as NaN shows as "Invalid".
                        if (fxBacProp.Value.Value == float.NaN.ToString())
                            sValue = "Invalid";
                        else
                            sValue = fxBacProp.Value.Value;
                        break;
                    case eBACnetPropertyIdentifier.NumberOfStates:
                        // A stored "-1" shows as 0 and a stored "0" shows as 256; any other count
                        // is shown as stored.
                        if (fxBacProp.Value.Value == "-1")
                            sValue = "0";
                        else if (fxBacProp.Value.Value == "0")
                            sValue = "256";
                        else
                            sValue = fxBacProp.Value.Value;
                        break;
                    case eBACnetPropertyIdentifier.DaylightSavingStatus:
                    case eBACnetPropertyIdentifier.UTCOffset:
                        // Shows "1" when an item is linked and "0" otherwise; the stored value
                        // itself is not read.
                        sValue = Convert.ToString(Convert.ToInt32((((IFXBACnetItemProperty)fxBacProp).Item != null)));
                        break;
                    // Valeurs boolean
                    case eBACnetPropertyIdentifier.OutOfService:
                    case eBACnetPropertyIdentifier.Polarity:
                    case eBACnetPropertyIdentifier.Reliability:
                        // An empty value shows unchecked. Otherwise any non-zero number counts as
                        // true, but the box shows checked only when an item is also linked: a
                        // stored "1" with no item still shows "0".
                        if (fxBacProp.Value.Value == string.Empty)
                            sValue = "0";
                        else
                            sValue = (Convert.ToBoolean(-Convert.ToInt32(fxBacProp.Value.Value)) && (((IFXBACnetItemProperty)fxBacProp).Item != null)) ? "1" : "0";
                        break;
                    // Object reference       
                    case eBACnetPropertyIdentifier.NotificationClass:
                    case eBACnetPropertyIdentifier.ListOfObjectPropertyReferences:
                        {
                            var bacnetObjectProperty = (IFXBACnetObjectProperty)fxBacProp;
                            // Shows the linked object's name, or an empty cell when no object is
                            // linked.
                            sValue = bacnetObjectProperty.BACnetObject?.Name ?? string.Empty;
                        }
                        break;
                    // These properties show their content in child rows, so the top-level value
                    // cell stays blank.
                    case eBACnetPropertyIdentifier.EventParameters:
                    case eBACnetPropertyIdentifier.StateText:
                        sValue = string.Empty;
                        break;
                    case eBACnetPropertyIdentifier.Priority:
                        sValue = string.Empty;
                        break;
                    case eBACnetPropertyIdentifier.TimeProgram:
                        // The choices come from the enum type of the item linked to the parent
                        // object's PresentValue. The stored value is compared with each state's
                        // Value as text, and the matching state's text is shown.
                        IFXBACnetObject bacCtrl = fxBacProp.Parent;
                        IFXBACnetItemProperty bacProp = (IFXBACnetItemProperty)bacCtrl.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        // Example: with states valued 0 and 1 and a stored "1", the loop stops at
                        // the second state and shows its text.
                        for (int i = 0; i < ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States.Count; i++)
                        {
                            if (fxBacProp.Value.Value == ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[i].Value.ToString())
                            {
                                sValue = ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[i].ToString();
                                break;
                            }
                        }
                        // When no state matches, the second state's text is shown.
                        if (string.IsNullOrEmpty(sValue))
                            sValue = ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[1].ToString();
                        break;

                    case eBACnetPropertyIdentifier.COV_Increment:
                        // Without application override the increment shows "Invalid"; with it, the
                        // stored value is shown.
                        if (!((IFXBACnetDeviceProperty)fxBacProp).ApplicationOverride)
                            sValue = "Invalid";
                        else
                            sValue = fxBacProp.Value.Value;
                        break;
                    default:
                        sValue = fxBacProp.Value.Value;
                        break;
                }
            }

            return sValue;
        }

        /// <summary>
        /// Gets the value to display.
        /// </summary>
        /// <param name="n">The n.</param>
        /// <param name="fxBacProp">The fx bac prop.</param>
        /// <returns></returns>
        private string _getValueToDisplay(string n, FXBACnetProperty fxBacProp)
        {
            // Reverse of the one-argument overload: n is the display text chosen in a combo, and
            // the result is the string to store. Identifiers not listed here yield null.
            switch ((eBACnetPropertyIdentifier)fxBacProp.BACnetPropertyIdentifier)
            {
                case eBACnetPropertyIdentifier.VendorIdentifier:
                    // Enum.Parse takes the member name and the result is stored as its number in
                    // text form, so a name whose member value is 3 is stored as "3".
                    eBACnetVendorIdentifier eVendorId = (eBACnetVendorIdentifier)Enum.Parse(typeof(eBACnetVendorIdentifier), n);
                    return Convert.ToString((int)eVendorId);
                case eBACnetPropertyIdentifier.CharSet:
                    eBACnetFxCharSet eCharSet = (eBACnetFxCharSet)Enum.Parse(typeof(eBACnetFxCharSet), n);
                    return Convert.ToString((int)eCharSet);
                case eBACnetPropertyIdentifier.EventEnable:
                    eBACnetEventEnable eEnableState = (eBACnetEventEnable)Enum.Parse(typeof(eBACnetEventEnable), n);
                    return Convert.ToString((int)eEnableState);
                case eBACnetPropertyIdentifier.NotifyType:
                    eBACnetNotifyType eNotify = (eBACnetNotifyType)Enum.Parse(typeof(eBACnetNotifyType), n);
                    return Convert.ToString((int)eNotify);
                case eBACnetPropertyIdentifier.AckRequired:
                    eBACnetAckRequired eAckRequired = (eBACnetAckRequired)Enum.Parse(typeof(eBACnetAckRequired), n);
                    return Convert.ToString((int)eAckRequired);
                // Looks up the chosen text among the PresentValue item's enum states and returns
                // that state's Value as text. Text with no match returns null.
                case eBACnetPropertyIdentifier.TimeProgram:
                    IFXBACnetObject bacCtrl = fxBacProp.Parent;
                    IFXBACnetItemProperty bacProp = (IFXBACnetItemProperty)bacCtrl.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                    int iStates = ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States.Count;
                    for (int i = 0; i < ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States.Count; i++)
                    {
                        if (n == ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[i].ToString())
                        {
                            return ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[i].Value.ToString();
                        }
                    }
                    return null;
            }
            return null;
        }

        /// <summary>
        /// Gets the values to display.
        /// </summary>
        /// <param name="fxBacProp">The fx bac prop.</param>
        /// <returns></returns>
        private string[] _getValuesToDisplay(FXBACnetProperty fxBacProp)
        {
            string[] multiValues = null;
            eBACnetPropertyIdentifier eBacId = (eBACnetPropertyIdentifier)fxBacProp.BACnetPropertyIdentifier;

            bool bUndefinedValue = _isUndefinedValue(fxBacProp);

            // An unmapped object's combo offers only "-", which is also what _getValueToDisplay
            // shows for it, so the cell's value is in its item list.
            if (bUndefinedValue)
                multiValues = new string[] { UNDEFINED_DISPLAY_TEXT_VALUE };
            else
            {
                switch (eBacId)
                {
                    // Multi values selection
                    case eBACnetPropertyIdentifier.AckRequired:
                        // Each list holds all member names of the enum whose names
                        // _getValueToDisplay shows for the same identifier, so the current value
                        // is one of the combo items.
                        multiValues = Enum.GetNames(typeof(eBACnetAckRequired));
                        break;
                    case eBACnetPropertyIdentifier.CharSet:
                        multiValues = Enum.GetNames(typeof(eBACnetFxCharSet));
                        break;
                    case eBACnetPropertyIdentifier.EventEnable:
                        multiValues = Enum.GetNames(typeof(eBACnetEventEnable));
                        break;
                    case eBACnetPropertyIdentifier.NotifyType:
                        multiValues = Enum.GetNames(typeof(eBACnetNotifyType));
                        break;
                    case eBACnetPropertyIdentifier.VendorIdentifier:
                        multiValues = Enum.GetNames(typeof(eBACnetVendorIdentifier));
                        break;
                    case eBACnetPropertyIdentifier.TimeProgram:
                        IFXBACnetObject bacCtrl = fxBacProp.Parent;
                        IFXBACnetItemProperty bacProp = (IFXBACnetItemProperty)bacCtrl.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                        // Only the first two states of the PresentValue item's enum type are
                        // offered; that type must have at least two states, or the States index
                        // goes out of range.
                        multiValues = new string[2];
                        for (int i = 0; i < multiValues.Length; i++)
                        {
                            multiValues[i] = ((EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type).States[i].ToString();
                        }
                        break;
                    default:
                        multiValues = new string[] { UNDEFINED_DISPLAY_TEXT_VALUE };
                        break;
                }

            }

            return multiValues;
        }


        /// <summary>
        /// Gets the state to display.
        /// </summary>
        /// <param name="bacState">State of the bac.</param>
        /// <param name="fxBacProp">The fx bac prop.</param>
        /// <returns></returns>
        private string _getStateToDisplay(IState bacState, FXBACnetProperty fxBacProp)
        {
            string sValue = string.Empty;
            eBACnetPropertyIdentifier eBacId = (eBACnetPropertyIdentifier)fxBacProp.BACnetPropertyIdentifier;
            IFXBACnetObject bacCtrl = null;
            IFXBACnetItemProperty bacProp = null;
            EnumType eType = null;

            switch (eBacId)
            {
                // State rows show the text of the state with the same Value in the PresentValue
                // item's enum type. For an event, the type comes from the item the event relates
                // to.
                case eBACnetPropertyIdentifier.StateText:
                    bacCtrl = fxBacProp.Parent;
                    bacProp = (IFXBACnetItemProperty)bacCtrl.GetPropertyById(eBACnetPropertyIdentifier.PresentValue);
                    // If the item is neither a network item nor an event, eType stays null when
                    // the loop below reads it.
                    if (bacProp.Item is IFXBACnetNetworkItem)
                        eType = (EnumType)((IFXBACnetNetworkItem)bacProp.Item).Type;
                    else
                        if (bacProp.Item is IFXBACnetEvent)
                            eType = (EnumType)((IFXBACnetNetworkItem)((IFXBACnetEvent)bacProp.Item).RelatedItem).Type;
                    foreach (IState state in eType.States)
                    {
                        // States are matched by Value, not by reference, so a state copy with the
                        // same Value finds its text.
                        if (state.Value == bacState.Value)
                        {
                            sValue = state.ToString();
                            break;
                        }
                    }
                    break;
                // Priority rows show the state's Name here, while GetValue shows its Value in the
                // value column.
                case eBACnetPropertyIdentifier.Priority:
                    sValue = bacState.Name;
                    break;
                case eBACnetPropertyIdentifier.EventParameters:
                    sValue = bacState.ToString();
                    break;
            }
            return sValue;
        }


        /// <summary>
        /// _is undefined value.
        /// </summary>
        /// <param name="fxBacProp">The fx bac prop.</param>
        /// <returns></returns>
        private bool _isUndefinedValue(FXBACnetProperty fxBacProp)
        {
            bool bIsUndefinedValue = false;
            // The result depends only on the parent object, so all properties of one object are
            // undefined together: that holds when the object can be mapped but is not mapped yet.
            IFXBACnetObject bacCtrl = fxBacProp.Parent;
            // Le controleur n'est pas un controleur mappé dans le FX mais est un controleur FX (specifique UI)
            bIsUndefinedValue = (bacCtrl.IsFxMappable && !bacCtrl.IsMapped);
            return bIsUndefinedValue;
        }

        /// <summary>
        /// _enables the columns.
        /// </summary>
        /// <param name="enable">if set to <c>true</c> [enable].</param>
        private void _enableColumns(bool enable)
        {
            // Only the inner grid's background colour changes; light grey marks that no object is
            // selected. Cell read-only states come from GetCellStyle.
            if (enable)
                _grdBACnetProperties.InnerGrid.BackgroundColor = SystemColors.Window;
            else
                _grdBACnetProperties.InnerGrid.BackgroundColor = Color.LightGray;
        }

        /// <summary>
        /// _retrive the property of a specific row is its a sub row
        /// </summary>
        /// <param name="oBacRow">The o bac row.</param>
        /// <returns></returns>
        private FXBACnetProperty _retriveProperty(JALBERIOGridRow oBacRow)
        {
            FXBACnetProperty bacProp = null;
            JALBERIOGridRow oParent = null;
            // A top-level row is bound to the property itself.
            if (oBacRow.IsRootNode())
                bacProp = oBacRow.BoundItem as FXBACnetProperty;
            else
            {
                int iLevel = oBacRow.Level;
                oParent = oBacRow;
                // Climbs ParentNode as many times as the row's Level, so Level must count the
                // steps up to the top-level row. A state row under "List of Values" therefore
                // reaches the event-parameter property two levels up.
                for (int i = 0; i < oBacRow.Level; i++)
                    oParent = oParent.ParentNode;
                bacProp = (FXBACnetProperty)oParent.BoundItem;
            }
            return bacProp;
        }
        #region ITableModel Members

        /// <summary>
        /// Gets the cell style.
        /// </summary>
        /// <param name="oJALBERIOGridRow">The o JALBERIO grid row.</param>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            FXBACnetProperty bacProp = null;
            IFXBACnetAssociableProperty bacAssoProp = null;
            IFXBACnetDeviceProperty bacDevProp = null;
            bool bIsEditable = false;
            bool bIsAssociable = false;
            // Each call builds a new style: editable and unselected-looking by default. The
            // branches below only make cells read-only and grey.
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            Font oFont = new Font("Verdana", 8.0F, FontStyle.Regular);
            oCellStyle.Font = oFont;
            oCellStyle.SelectionBackColor = SystemColors.Window;
            oCellStyle.SelectionForeColor = SystemColors.ControlText;
            oCellStyle.ForeColor = Color.Black;
            oCellStyle.ReadOnly = false;

            switch ((eUIBACnetPropertiesColumns)column)
            {
                // La première colonne est le nom de la propriété
                case eUIBACnetPropertiesColumns.Name:
                    // The name column is always read-only grey and left-aligned; selection keeps
                    // the grey so a selected row does not change colour.
                    oCellStyle.BackColor = Color.LightGray;
                    oCellStyle.SelectionBackColor = Color.LightGray;
                    oCellStyle.ReadOnly = true;
                    oCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
                    break;
                // La seconde colonne est la valeur de la propriété
                case eUIBACnetPropertiesColumns.Value:
                    oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                    // Child rows are styled by their top-level property, but the explicit-link
                    // test below reads the row's own bound item.
                    bacProp = _retriveProperty(oJALBERIOGridRow);
                    // Undefined values are always read-only; they stay white only when the row is
                    // bound to an associable property with an explicit link, and every other row
                    // turns grey.
                    if (_isUndefinedValue(bacProp))
                    {
                        oCellStyle.ReadOnly = true;
                        bacAssoProp = oJALBERIOGridRow.BoundItem as IFXBACnetAssociableProperty;
                        if (bacAssoProp == null || !bacAssoProp.IsExplicitLink)
                        {
                            oCellStyle.BackColor = Color.LightGray;
                            oCellStyle.SelectionBackColor = Color.LightGray;
                        }
                    }
                    else
                        // Its an architecture update
                        if (bacProp is IFXBACnetItemProperty)
                        {
                            // Item properties are read-only in every row.
                            oCellStyle.ReadOnly = true;
                            IFXBACnetItem bacItem = ((IFXBACnetItemProperty)bacProp).Item;
                            // Item properties are only changed through the selection button. They
                            // are greyed when nothing is linked, when the parent object is not
                            // there, on an alternate schedule, or, for child rows, when the linked
                            // item is an output or an event (whose child check box stays disabled).
                            if (bacItem == null || !HasFatherObject(bacProp.Parent) || IsAlternateSchedule(bacProp.Parent) || !oJALBERIOGridRow.IsRootNode() && (!(bacItem is IFXBACnetNetworkItem) || ((IFXBACnetNetworkItem)bacItem).Direction == eDirection.Output))
                            {
                                oCellStyle.BackColor = Color.LightGray;
                                oCellStyle.SelectionBackColor = Color.LightGray;
                            }
                        }
                        else
                            if (bacProp is IFXBACnetDeviceProperty)
                            {
                                // On the top-level row, the value is editable only while
                                // ApplicationOverride is set; otherwise it is read-only grey.
                                bacDevProp = (IFXBACnetDeviceProperty)bacProp;
                                // Si on est sur l'application override on grise le contenu
                                if (oJALBERIOGridRow.IsRootNode())
                                {
                                    if (bacDevProp.ApplicationOverride == false)
                                    {
                                        oCellStyle.ReadOnly = true;
                                        oCellStyle.BackColor = Color.LightGray;
                                        oCellStyle.SelectionBackColor = Color.LightGray;
                                    }
                                }
                                else
                                {
                                    // The override check row under a device property is read-only
                                    // here.
                                    oCellStyle.ReadOnly = true;
                                }

                            }
                            else
                                if (bacProp is IFXBACnetStatesProperty)
                                {
                                    // A states property's own row and every row of an
                                    // event-parameter property are read-only grey; the state child
                                    // rows of other states properties stay editable.
                                    if (oJALBERIOGridRow.IsRootNode() || bacProp is IFXBACnetEventParamsProperty)
                                    {
                                        oCellStyle.ReadOnly = true;
                                        oCellStyle.BackColor = Color.LightGray;
                                        oCellStyle.SelectionBackColor = Color.LightGray;
                                    }
                                }
                                else
                                {
                                    // Remaining properties follow their design qualifiers:
                                    // editable and associable gives read-only without grey, not
                                    // editable gives read-only grey, and editable alone stays
                                    // editable.
                                    bIsEditable = bacProp.DesignQualifiers.IsEditable;
                                    bIsAssociable = bacProp.DesignQualifiers.IsAssociable;
                                    if (bIsAssociable && bIsEditable)
                                    {
                                        oCellStyle.ReadOnly = true;
                                    }
                                    else
                                        if (!bIsEditable)
                                        {
                                            oCellStyle.ReadOnly = true;
                                            oCellStyle.BackColor = Color.LightGray;
                                            oCellStyle.SelectionBackColor = Color.LightGray;
                                        }
                                }
                    break;
                default:
                    // Any column index outside the two enum members throws, so the grid must ask
                    // only for columns counted by GetColumnCount.
                    throw new Exception("Not managed column");
            }

            return oCellStyle;
        }

        /// <summary>
        /// Gets the column count.
        /// </summary>
        /// <returns></returns>
        int ITableModel.GetColumnCount()
        {
            // One column per member of eUIBACnetPropertiesColumns, which the switches in this
            // class treat as Name and Value.
            return Enum.GetValues(typeof(eUIBACnetPropertiesColumns)).Length;
        }

        /// <summary>
        /// Gets the column header.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns></returns>
        object ITableModel.GetColumnHeader(int column)
        {
            // Header text comes from the enum member through EnumStringConverter, so it follows
            // that converter's mapping rather than the literal member name.
            switch ((eUIBACnetPropertiesColumns)column)
            {
                case eUIBACnetPropertiesColumns.Name:
                    return EnumStringConverter.EnumToString<eUIBACnetPropertiesColumns>(eUIBACnetPropertiesColumns.Name);
                case eUIBACnetPropertiesColumns.Value:
                    return EnumStringConverter.EnumToString<eUIBACnetPropertiesColumns>(eUIBACnetPropertiesColumns.Value);
                default:
                    throw new Exception("Not managed column");
            }
        }

        /// <summary>
        /// Besides returning the width, this sets the column's MinimumWidth and header style as
        /// side effects.
        /// </summary>
        int ITableModel.GetColumnWidth(int column)
        {
            // The even share is reduced by 2 pixels. Division comes before subtraction, so a
            // 400-pixel grid with two columns gives 400 / 2 - 2 = 198.
            int iACount = 2;
            int iNewWidth = (_grdBACnetProperties.Size.Width) / Enum.GetValues(typeof(eUIBACnetPropertiesColumns)).Length - iACount;
            _grdBACnetProperties.InnerGrid.Columns[column].MinimumWidth = iNewWidth;
            _configureHeaderCell(_grdBACnetProperties.InnerGrid.Columns[column].HeaderCell);
            return iNewWidth;
        }

        /// <summary>
        /// No context menu is offered on any row.
        /// </summary>
        ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        /// <summary>
        /// The cell type for a row is chosen from the top-level property's UI type together with
        /// whether the row is at the top or is a child.
        /// </summary>
        DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            FXBACnetProperty bacProp = null;
            IFXBACnetItem bacItem = null;
            DataGridViewCell oCell = null;
            Image oImage = null;
            bool bEnabled = false;

            bacProp = _retriveProperty(oJALBERIOGridRow);

            switch ((eUIBACnetPropertiesColumns)column)
            {
                // La première colonne est le nom de la propriété
                case eUIBACnetPropertiesColumns.Name:
                    // A top-level row with children gets a tree cell at indent 0; every child row,
                    // including those two levels down, gets a tree cell at indent 1; rows with no
                    // parent and no children get a plain text cell.
                    if (oJALBERIOGridRow.IsRootNode() && oJALBERIOGridRow.ChildrenNodes != null)
                        oCell = new JALBERIOTreeGridCell(null, 0);
                    else
                        if (oJALBERIOGridRow.ParentNode != null)
                            oCell = new JALBERIOTreeGridCell(null, 1);
                        else
                            oCell = new DataGridViewTextBoxCell();
                    break;
                // La seconde colonne est la valeur de la propriété
                case eUIBACnetPropertiesColumns.Value:
                    {
                        switch (bacProp.DesignQualifiers.UIType)
                        {
                            // Top-level rows get a selection button. Child rows get a check box,
                            // which ShowProperties adds under commandable properties.
                            case BACnetPropertyUIType.BUTTON:
                                // Racine seulement
                                if (oJALBERIOGridRow.IsRootNode())
                                {
                                    oCell = new JALBERIOSelectionCell();
                                    oImage = _getImage(bacProp);
                                    if (oImage != null)
                                    {
                                        ((JALBERIOSelectionCell)oCell).SetImage(oImage);
                                    }
                                    if (bacProp is IFXBACnetItemProperty)
                                    {
                                        bacItem = ((IFXBACnetItemProperty)bacProp).Item;
                                        // The button is disabled once an item is linked, as long
                                        // as the parent object exists and is not an alternate
                                        // schedule; it stays clickable while nothing is linked.
                                        if (bacItem != null)
                                        {
                                            // On désactive pas lorsque l'objet pére n'est pas créé, ni alternative schedule
                                            if (HasFatherObject(bacProp.Parent) && !IsAlternateSchedule(bacProp.Parent))
                                            {
                                                ((JALBERIOSelectionCell)oCell).ButtonState = System.Windows.Forms.VisualStyles.PushButtonState.Disabled;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // The check box is enabled only when the linked item is a
                                    // network item with Input direction; in every other case
                                    // bEnabled stays false.
                                    oCell = new JALBERIOCheckBoxCell();
                                    ((JALBERIOCheckBoxCell)oCell).CheckBoxVisible = true;
                                    if (bacProp is IFXBACnetItemProperty)
                                    {
                                        bacItem = ((IFXBACnetItemProperty)bacProp).Item;
                                        if (bacItem is IFXBACnetNetworkItem)
                                        {
                                            bEnabled = ((bacItem != null) && ((IFXBACnetNetworkItem)bacItem).Direction == eDirection.Input);
                                        }
                                        
                                    }
                                    ((JALBERIOCheckBoxCell)oCell).Enabled = bEnabled;
                                }
                                break;
                            case BACnetPropertyUIType.CHECK:
                                oCell = new JALBERIOCheckBoxCell();
                                ((JALBERIOCheckBoxCell)oCell).CheckBoxVisible = true;
                                // A check cell is enabled when the property is editable and, for
                                // item properties, only while an item is linked.
                                bEnabled = bacProp.DesignQualifiers.IsEditable;

                                if (bacProp is IFXBACnetItemProperty)
                                {
                                    bEnabled = bEnabled && ((IFXBACnetItemProperty)bacProp).Item != null;

                                }
                                ((JALBERIOCheckBoxCell)oCell).Enabled = bEnabled;
                                break;
                            case BACnetPropertyUIType.LIST:
                                // The combo items must contain the value GetValue returns for this
                                // row, so both come from matching display strings.
                                oCell = new DataGridViewComboBoxCell();
                                ((DataGridViewComboBoxCell)oCell).Items.AddRange((object[])_getValuesToDisplay(bacProp));
                                break;
                            case BACnetPropertyUIType.NUMERICBOX:
                                // The limits come from the property's Value. MaxInputLength is the
                                // character count of the Max string, so Max "100" allows 3
                                // characters.
                                if (oJALBERIOGridRow.IsRootNode())
                                {
                                    oCell = new DataGridViewNumericCell(bacProp.Value.Type);
                                    ((DataGridViewNumericCell)oCell).MaximumValue = bacProp.Value.Max;
                                    ((DataGridViewNumericCell)oCell).MinimumValue = bacProp.Value.Min;
                                    ((DataGridViewTextBoxCell)(DataGridViewNumericCell)oCell).MaxInputLength = bacProp.Value.Max.Length;
                                }
                                else
                                    if (bacProp is IFXBACnetDeviceProperty)
                                    {
                                        oCell = new JALBERIOCheckBoxCell();
                                        ((JALBERIOCheckBoxCell)oCell).CheckBoxVisible = true;
                                        if (!_isUndefinedValue(bacProp))
                                            ((JALBERIOCheckBoxCell)oCell).Enabled = true;
                                        else
                                            ((JALBERIOCheckBoxCell)oCell).Enabled = false;
                                    }
                                    else
                                    {
                                        oCell = new DataGridViewNumericCell(bacProp.Value.Type);
                                        ((DataGridViewNumericCell)oCell).MaximumValue = bacProp.Value.Max;
                                        ((DataGridViewNumericCell)oCell).MinimumValue = bacProp.Value.Min;
                                        ((DataGridViewTextBoxCell)(DataGridViewNumericCell)oCell).MaxInputLength = bacProp.Value.Max.Length;
                                    }
                                break;
                            case BACnetPropertyUIType.TEXTBOX:
                                // States properties take this branch on every row, so their child
                                // rows get text cells, while other properties' child rows reach
                                // only the device check box case.
                                if (oJALBERIOGridRow.IsRootNode() || bacProp is IFXBACnetStatesProperty)
                                {
                                    if (bacProp is IFXBACnetObjectProperty)
                                    {
                                        oCell = new JALBERIOTextImageCell();
                                        oImage = _getImage(bacProp);
                                        if (oImage != null)
                                        {
                                            ((JALBERIOTextImageCell)oCell).SetImage(oImage);
                                        }
                                    }
                                    else
                                    {
                                        // Description accepts up to 24 characters and other text
                                        // properties up to 20.
                                        oCell = new DataGridViewTextBoxCell();
                                        if (bacProp.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.Description)
                                            ((DataGridViewTextBoxCell)oCell).MaxInputLength = 24;
                                        else
                                            ((DataGridViewTextBoxCell)oCell).MaxInputLength = 20;
                                    }
                                }
                                else
                                    if (bacProp is IFXBACnetDeviceProperty)
                                    {
                                        // A text-type device property's child row is its override
                                        // check box. A child row of any other text property gets
                                        // no cell, and null is returned.
                                        oCell = new JALBERIOCheckBoxCell();
                                        ((JALBERIOCheckBoxCell)oCell).CheckBoxVisible = true;
                                        if (!_isUndefinedValue(bacProp))
                                            ((JALBERIOCheckBoxCell)oCell).Enabled = true;
                                        else
                                            ((JALBERIOCheckBoxCell)oCell).Enabled = false;
                                    }
                                break;
                            default:
                                // A UI type not handled above throws instead of returning a null
                                // cell.
                                throw new System.ApplicationException("Cell not managed");
                        }
                        break;
                    }
                default:
                    throw new System.ApplicationException("Column not managed");
            }

            return oCell;
        }

        /// <summary>
        /// No tooltip is shown on any cell.
        /// </summary>
        string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            return null;
        }

        /// <summary>
        /// Returns what a cell displays: text for name and text cells, and 0 or 1 for check boxes,
        /// matching the cell types GetGridCell chooses.
        /// </summary>
        object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            FXBACnetProperty bacProp = null;
            IFXBACnetItem bacItem = null;
            IFXBACnetObject bacCtrl = null;
            object oValue = string.Empty;

            bacProp = _retriveProperty(oJALBERIOGridRow);

            switch ((eUIBACnetPropertiesColumns)column)
            {
                // La première colonne est le nom de la propriété
                case eUIBACnetPropertiesColumns.Name:
                    // Top-level rows show the property name, state rows the state text from
                    // _getStateToDisplay, and label rows their label string.
                    if (oJALBERIOGridRow.BoundItem is FXBACnetProperty)
                        oValue = ((FXBACnetProperty)oJALBERIOGridRow.BoundItem).Name;
                    else
                        if (oJALBERIOGridRow.BoundItem is IState)
                            oValue = _getStateToDisplay((IState)oJALBERIOGridRow.BoundItem, bacProp);
                        else
                            oValue = oJALBERIOGridRow.BoundItem.ToString();
                    break;
                // La seconde colonne est la valeur de la propriété
                case eUIBACnetPropertiesColumns.Value:
                    switch (bacProp.DesignQualifiers.UIType)
                    {
                        case BACnetPropertyUIType.BUTTON:
                            // Si racine
                            if (oJALBERIOGridRow.IsRootNode())
                            {
                                // The button's text is the name of the linked item (the related
                                // item for an event) or of the linked object; with nothing linked
                                // it stays empty.
                                if (bacProp is IFXBACnetItemProperty)
                                {
                                    bacItem = ((IFXBACnetItemProperty)bacProp).Item;
                                    if (bacItem != null)
                                    {
                                        if (bacItem is IFXBACnetEvent)
                                            oValue = ((IFXBACnetEvent)bacItem).RelatedItem.Name;
                                        else
                                            oValue = bacItem.Name;
                                    }
                                }
                                else
                                    if (bacProp is IFXBACnetObjectProperty)
                                    {
                                        bacCtrl = ((IFXBACnetObjectProperty)bacProp).BACnetObject;
                                        if (bacCtrl != null)
                                        {
                                            oValue = bacCtrl.Name;
                                        }
                                    }
                            }
                            else
                            {
                                // Child rows of button properties show the Commandable flag as 0
                                // or 1; this path expects the property to be an
                                // IFXSwBACnetItemProperty.
                                oValue = System.Convert.ToInt32(((IFXSwBACnetItemProperty)bacProp).Commandable);
                            }
                            break;
                        case BACnetPropertyUIType.CHECK:
                            // _getValueToDisplay returns "0" or "1" for check properties, so this
                            // yields an int for the check box.
                            oValue = System.Convert.ToInt32(_getValueToDisplay(bacProp));
                            break;
                        // BACnetPropertyUIType.TEXTBOX / BACnetPropertyUIType.LIST
                        case BACnetPropertyUIType.TEXTBOX:
                        case BACnetPropertyUIType.LIST:
                        case BACnetPropertyUIType.NUMERICBOX:
                            if (oJALBERIOGridRow.IsRootNode())
                            {
                                // Top-level text, list and numeric cells show the string from
                                // _getValueToDisplay, so a combo's value matches one of its item
                                // names.
                                oValue = _getValueToDisplay(bacProp);
                            }
                            else
                                if (bacProp is IFXBACnetStatesProperty)
                                {
                                    // The Time Delay row is found by its label text. Its value is
                                    // shown only for a mapped object; otherwise it shows "-".
                                    if (((object)oJALBERIOGridRow.BoundItem).ToString() == LABEL_TIME_DELAY)
                                    {
                                        if (!_isUndefinedValue(bacProp))
                                            oValue = ((IFXBACnetEventParamsProperty)bacProp).TimeDelay;
                                        else
                                            oValue = UNDEFINED_DISPLAY_TEXT_VALUE;
                                    }
                                    else
                                    {
                                        if (oJALBERIOGridRow.BoundItem is IState)
                                        {
                                            // Priority state rows show the state's Value and other
                                            // states show its Name. The "List of Values" row keeps
                                            // the empty default.
                                            if(bacProp.BACnetPropertyIdentifier == (int)eBACnetPropertyIdentifier.Priority)
                                                oValue = ((IState)oJALBERIOGridRow.BoundItem).Value;
                                            else
                                                oValue = ((IState)oJALBERIOGridRow.BoundItem).Name;
                                        }
                                    }
                                }
                                else
                                    if (bacProp is IFXBACnetDeviceProperty)
                                    {
                                        // The check rows under a device property read
                                        // ApplicationOverride from the parent row's property as 0
                                        // or 1, whether the row is labelled "Enabled" or
                                        // "Application override".
                                        oValue = System.Convert.ToInt32(((IFXBACnetDeviceProperty)(FXBACnetProperty)oJALBERIOGridRow.ParentNode.BoundItem).ApplicationOverride);
                                    }
                            break;
                    }
                    break;
                default:
                    throw new Exception("Not managed cell");
            }

            return oValue;
        }

        /// <summary>
        /// Rows are rebuilt by ShowProperties rather than refreshed one by one, so this does
        /// nothing.
        /// </summary>
        void ITableModel.RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {

        }
        #endregion
    }
}
