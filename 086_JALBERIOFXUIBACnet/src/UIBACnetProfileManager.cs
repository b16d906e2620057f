/*
 * Shows a BACnet profile as a two-column tree grid and passes the user's edits to delegates that
 * the owner assigns. Template rows (IBACnetObjTemplate) are the root nodes, and object rows
 * (IFXBACnetObject) sit beneath them. The grid builds its cells, styles, values, menus and
 * tooltips through the ITableModel members. The constructor wires handlers that turn double-click,
 * F2, context-menu clicks and committed cell values into delegate calls such as RenameObject,
 * ChangeObjectIdentifier, CreateUIObject and RemoveObject, and the grid is rolled back when a
 * delegate refuses. _currentType and _currentId remember the selected object, so that after a
 * reload or a removal _setCurrentObject can find it again or step back to a nearby object. Every
 * delegate is called directly, so all of them must be assigned before LoadProfile runs or the grid
 * raises events.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.BACnet.Core;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.UI.DataGridViewCells;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UI.Controls;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A row whose bound item is an IBACnetObjTemplate is treated as a category root, and any other
    /// row is cast to IFXBACnetObject. AddObject, RemoveAll and _retriveCurrentType depend on this
    /// two-level shape.
    /// </summary>
    internal class UIBACnetProfileManager : ITableModel
    {
        #region ENUMS

        /// <summary>
        /// The values double as column indexes, and GetColumnCount counts them. A new value
        /// therefore adds a column, and GetCellStyle, GetColumnHeader, GetColumnWidth, GetGridCell,
        /// GetToolTip and GetValue each throw unless a case for it is added.
        /// </summary>
        internal enum eUIBACnetProfileColumns
        {
            [EnumAttribute("Object")]
            Object = 0,

            [EnumAttribute("Identifier")]
            Identifier
        }

        #endregion

        #region CONSTANT

        /// <summary>
        /// Sets the upper bound of the numeric Identifier cell in GetGridCell. Its seven digits
        /// also give that cell's MaxInputLength, so typed ids stay within 0..4194303 and the
        /// Convert.ToInt32 in the value-changed handler cannot overflow.
        /// </summary>
        private const int    MAX_OBJ_ID_VALUE             = 4194303;               //(2power22 - 1)
        private const int    MIN_OBJ_ID_VALUE             = 0;
        /// <summary>
        /// Subtracted only from the Object column in GetColumnWidth. On a 500 px grid, the columns
        /// start at 500*0.77=385 and 500*0.22=110. The resize handler ignores the offset and gives
        /// 390 and 110.
        /// </summary>
        private const double OFFSET_PERCENT               = 0.01;
        /// <summary>
        /// The two shares add up to 1.0. The resize handler indexes them by column position, so
        /// their order must match eUIBACnetProfileColumns.
        /// </summary>
        private const double OBJ_COL_PERCENT              = 0.78;
        private const double ID_COL_PERCENT               = 0.22;

        /// <summary>
        /// The identifier-clash dialog appends MSG_BOX_TEXT_INFO to the name of the object that
        /// already holds the id, then adds a line break and MSG_BOX_TEXT_QUESTION.
        /// </summary>
        public  const string MSG_BOX_CAPTION                    = "Existing object Id.";
        public  const string MSG_BOX_TEXT_INFO                  = " object has the same identifier, it has to unique in object category.";
        public  const string MSG_BOX_TEXT_QUESTION              = "Do you want exchange the two Ids ?";

        /// <summary>
        /// Set on the Object header cell when GetContextMenu builds the header menu for a null row.
        /// </summary>
        public  const string EXPAND_COLLAPSE_ALL_TOOL_TIP       = "Right click to expand or collapse entire profile";
        public  const string MAKEABLE_TMPL_TOOL_TIP             = "Right click to add object";
        public  const string NOT_MAKEABLE_TMPL_TOOL_TIP         = "This object can't be create directly";

        public  const string EDITABLE_OBJ_TOOL_TIP              = "Right click to configure object";

        #endregion

        #region DELEGATE

        /// <summary>
        /// GetUIProfile fills the row list for LoadProfile. CreateUIObject binds a new object to an
        /// empty row. A false result from RenameObject or ChangeObjectIdentifier refuses the edit,
        /// and a true result from ExceedLimit blocks adding. A true result from HasFatherObject
        /// locks the object against rename and menus.
        /// </summary>
        public   GetUIProfile            GetUIProfile;
        public   CreateUIObject          CreateUIObject;
        public   SelectedUIObject        SelectedUIObject;
        public   RenameObject            RenameObject;
        public   RemoveObject            RemoveObject;
        public   ChangeObjectIdentifier  ChangeObjectIdentifier;
        public   ShowProperties          ShowProperties;
        public   RemoveRelatedObject     RemoveRelatedObject;
        public   HasFatherObject         HasFatherObject;
        public   ExceedLimit             ExceedLimit;

        #endregion

        #region PRIVATE MEMBERS

        /// <summary>
        /// Every handler and model member works on this grid. It is set once by the constructor.
        /// </summary>
        private JALBERIOGrid   _grdBACnetProfile                       = null;
        /// <summary>
        /// This field and _currentId together name the object to reselect. With the defaults, the
        /// first LoadProfile looks for the Device object with id 0.
        /// </summary>
        private eBACnetObjectTypes _currentType                   = eBACnetObjectTypes.Device;
        private int       _currentId                              = 0;
        /// <summary>
        /// Invoked with eBACnetItemType.Calendar when the FastMap item of the Calendar template
        /// menu is clicked.
        /// </summary>
        internal FastMap  CalendarFastMap;

        #endregion

        #region CTR

        /// <summary>
        /// Only stores the grid and subscribes the handlers. Rows appear only after LoadProfile.
        /// </summary>
        internal UIBACnetProfileManager(JALBERIOGrid grdBACnetProfile)
        {
            
            _grdBACnetProfile               = grdBACnetProfile;
            _associateEvents();
            
        }


        #endregion


        #region JALBERIO EVENTS

        void grdBACnetProfile_OnCellDblClick(object sender, JALBERIOGridCellEventArgs e)
        {
            // The 'as' cast gives null on template rows, and _objectCanBeRenamed rejects null, so
            // double-clicking a category does nothing.
            IFXBACnetObject fxBacObj                  = e.BoundRow.BoundItem as IFXBACnetObject;

            if (_objectCanBeRenamed(fxBacObj))
            {
                // The cell is unlocked only for this edit. CellEndEdit and PreviewKeyDown set it
                // back to read-only. .NET begins the edit of a current cell so unlocked, Mono does not.
                e.BoundRow.Cells[0].ReadOnly = false;
                _grdBACnetProfile.InnerGrid.BeginEdit(true);
            }

        }

        /// <summary>
        /// F2 unlocks and edits the current cell under the same rule as double-click. The cell is
        /// locked again by CellEndEdit or PreviewKeyDown.
        /// </summary>
        void grdBACnetProfile_KeyDown(object sender, KeyEventArgs e)
        {
            
            JALBERIOGridRow row                   = (JALBERIOGridRow)_grdBACnetProfile.CurrentCell.OwningRow;
            IFXBACnetObject fxBacObj         = row.BoundItem as IFXBACnetObject;

            if (e.KeyCode == Keys.F2 && _objectCanBeRenamed(fxBacObj))
            {
                _grdBACnetProfile.CurrentCell.ReadOnly = false;
                _grdBACnetProfile.InnerGrid.BeginEdit(true);
            }
            
        }

        /// <summary>
        /// _setCurrentObject(row) stores the clicked object's type and id and reselects it, while
        /// template rows leave the stored pair unchanged.
        /// </summary>
        void grdBACnetProfile_OnSelectedCellChanged(object sender, JALBERIOGridCellEventArgs e)
        {

            _setCurrentObject(e.BoundRow);
            // A right click leaves the current cell on the name column, so F2 and double-click rename act
            // on the object name; a left click then makes the clicked cell current (JALBERIOGrid).
            _grdBACnetProfile.CurrentCell   = e.BoundRow.Cells[0];

        }

        /// <summary>
        /// Column 1 carries identifier edits and column 0 carries name edits. Each is passed to its
        /// delegate, and a refused change is either undone or resolved by swapping ids with the
        /// object that holds the new id.
        /// </summary>
        void grdBACnetProfile_OnCellValueChanged(object sender, JALBERIOGridCellEventArgs e)
        {

            if (e.ColumnIndex == 1)
            {
                IFXBACnetObject fxBacObj          = e.BoundRow.BoundItem as IFXBACnetObject;
                int objId                         = fxBacObj.Identifier;
                // The numeric cell from GetGridCell limits input to 0..4194303, so the parsed
                // value fits in an int.
                int newId                         = System.Convert.ToInt32(e.Value.ToString());

                // If the same id is entered again, neither the delegate nor the dialog is called.
                if(fxBacObj.Identifier != newId)
                {
                    if (!this.ChangeObjectIdentifier(newId, fxBacObj))
                    {
                        eBACnetObjectTypes currType   = fxBacObj.Type;
                        // A refused id is searched for among rows of the same object type. Objects
                        // of other types may share the number.
                        foreach (JALBERIOGridRow row in _grdBACnetProfile.Rows)
                        {
                            if (row.BoundItem is IFXBACnetObject)
                            {
                                IFXBACnetObject tmpObj  = (IFXBACnetObject)row.BoundItem;
                                if (tmpObj.Identifier == newId && currType == tmpObj.Type)
                                {
                                    // Button2 is No, so pressing Enter on this dialog declines the
                                    // swap and the edit is rolled back.
                                    DialogResult dr   = MessageBox.Show(tmpObj.Name + MSG_BOX_TEXT_INFO + "\r\n" + MSG_BOX_TEXT_QUESTION,
                                                                                      MSG_BOX_CAPTION,
                                                                                      MessageBoxButtons.YesNo,
                                                                                      MessageBoxIcon.Question,
                                                                                      MessageBoxDefaultButton.Button2);
                                    if (dr.Equals(DialogResult.Yes))
                                    {
                                        // The other object is moved to -1 first, which frees
                                        // newId. For example, to give A (id 5) the id 7 held by B,
                                        // B goes to -1, then A to 7, and then B's cell is set to
                                        // 5.
                                        this.ChangeObjectIdentifier(-1, tmpObj);
                                        this.ChangeObjectIdentifier(newId, fxBacObj);
                                        row.Cells[1].Value = objId;
                                        this.ShowProperties();
                                    }
                                    else if (dr.Equals(DialogResult.No))
                                    {
                                        _grdBACnetProfile.Rollback();
                                    }

                                    // Only the first same-type match is handled, because ids are
                                    // expected to be unique inside a category.
                                    break;
                                }
                            }
                            else
                                continue;
                        }
                    }
                    else
                        this.ShowProperties();
                }
            }
            else if (e.ColumnIndex == 0)
            {
                // A rename that the owner refuses is undone in the grid through Rollback.
                IFXBACnetObject fxBacObj          = (IFXBACnetObject)e.BoundRow.BoundItem;
                string          newName           = e.Value.ToString();

                if (!this.RenameObject(newName, fxBacObj))
                {
                    _grdBACnetProfile.Rollback();
                }
            }
        }

        /// <summary>
        /// Reports the newly current row to the owner and refreshes the properties view. Template
        /// rows are reported as well.
        /// </summary>
        void grdBACnetProfile_OnCurrentRowChange(object sender, JALBERIOGridCellEventArgs e)
        {
            JALBERIOGridRow row                  = (JALBERIOGridRow)_grdBACnetProfile.Rows[e.RowIndex];

            this.SelectedUIObject(e.BoundRow);
            this.ShowProperties();
        }

        /// <summary>
        /// Re-locks the name cell after every edit. It was unlocked only for that edit by
        /// double-click, F2 or the Rename menu item.
        /// </summary>
        void grdBACnetProfile_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            _grdBACnetProfile.Rows[e.RowIndex].Cells[0].ReadOnly  = true;
        }

        /// <summary>
        /// Recomputes both column widths from the grid width. It also sets MinimumWidth, so a
        /// column cannot be dragged narrower than its share. On a 400 px grid, the columns get 312
        /// and 88.
        /// </summary>
        void grdBACnetProfile_OnGridResize(object sender, EventArgs e)
        {
            double[] cellWidth          = new double[] { OBJ_COL_PERCENT, ID_COL_PERCENT };
            DataGridView gd             = (DataGridView)sender;

            for (int i = 0; i < gd.Columns.Count; i++)
            {
                int w                     = System.Convert.ToInt32(gd.Width * cellWidth[i]);
                gd.Columns[i].MinimumWidth= w;
                gd.Columns[i].Width       = w;
            }
        }

        /// <summary>
        /// Before a template's context menu opens, RemoveAll is disabled when the template has no
        /// child rows and enabled otherwise.
        /// </summary>
        void grdBACnetProfile_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            JALBERIOGridRow row                    = null;
            ContextMenuStrip cxtMenuStrip     = null;

            // Row index -1 is the column header row, which has its own menu.
            if (e.RowIndex == -1)
                return;

            if (e.Button == MouseButtons.Right)
            {
                row                = (JALBERIOGridRow)_grdBACnetProfile.Rows[e.RowIndex];
                if (row.BoundItem is IBACnetObjTemplate)
                {
                    // Reads the menu that GetContextMenu built for the name cell. A name that is
                    // missing from the menu gives a null lookup.
                    cxtMenuStrip                   = row.Cells[0].ContextMenuStrip;

                    if (cxtMenuStrip != null)
                    {
                        ToolStripItem remAllItem       = cxtMenuStrip.Items[eMenuItem.RemoveAll.ToString()];

                        if ((remAllItem != null &&
                            row.ChildrenNodes  == null) ||
                            row.ChildrenNodes.Count == 0
                            )
                            remAllItem.Enabled = false;
                        else
                            remAllItem.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Hooks the key preview of the editing control, so that Return and Escape can lock the
        /// name cell again while the edit ends.
        /// </summary>
        void grdBACnetProfile_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            e.Control.PreviewKeyDown += new PreviewKeyDownEventHandler(grdBACnetProfile_PreviewKeyDown);

        }

        /// <summary>
        /// Escape on the name column undoes the pending name through Rollback. Return and Escape
        /// make the cell read-only again, and any other key keeps it editable while the user types.
        /// </summary>
        void grdBACnetProfile_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            DataGridViewCell cell   = null;
            int colIndexObjName = 0;

            cell = _grdBACnetProfile.CurrentCell;

            if (cell.ColumnIndex == colIndexObjName && (e.KeyCode == Keys.Escape))
            {
                _grdBACnetProfile.Rollback();
            }
            
            cell.ReadOnly           = (e.KeyCode == Keys.Return || e.KeyCode == Keys.Escape);
        }

        #endregion

        #region INTERNAL METHODS

        /// <summary>
        /// The owner fills the list through GetUIProfile, and all rows are added in one call. Then
        /// the remembered object, or the nearest lower one, is made current.
        /// </summary>
        internal void LoadProfile()
        {
            List<JALBERIOGridRow> jalberioRowList    = new List<JALBERIOGridRow>();
            this.GetUIProfile(jalberioRowList);
            _grdBACnetProfile.AddRow(jalberioRowList);
            _setCurrentObject();
        }

        /// <summary>
        /// Rebuilds the whole grid. _currentType and _currentId are kept, so the same object is
        /// reselected after the reload.
        /// </summary>
        internal void UpdateUIProfile()
        {
            _grdBACnetProfile.Rows.Clear();
            this.LoadProfile();
        }

        /// <summary>
        /// Adds a row for an object created elsewhere under the template row of the same type. If
        /// no template of that type exists, nothing is added.
        /// </summary>
        internal void AddObject(IFXBACnetObject fxBacObject)
        {
            foreach (JALBERIOGridRow rootNode in _grdBACnetProfile.Rows)
            {
                IBACnetObjTemplate objTemplate  = rootNode.BoundItem as IBACnetObjTemplate;
                if (objTemplate != null && objTemplate.Type == fxBacObject.Type)
                {
                    JALBERIOGridRow newRow     = new JALBERIOGridRow(rootNode, fxBacObject);
                    _addObjectToProfile(newRow);
                    break;
                }
            }
        }

        /// <summary>
        /// Removes only the grid row whose bound item is the same reference, without calling the
        /// RemoveObject delegate. The result is true whether or not a row was found.
        /// </summary>
        internal bool DeleteObject(IFXBACnetObject fxBacObj)
        {
            foreach (JALBERIOGridRow row in _grdBACnetProfile.Rows)
            {
                if (row.BoundItem is IFXBACnetObject)
                {
                    if((IFXBACnetObject)row.BoundItem == fxBacObj)
                    {
                        _grdBACnetProfile.RemoveRow(row);
                        break;
                    }
                }
            }

            return true;
        }

        internal static void ShowExceedLimitMsg(string msg)
        {
            MessageBox.Show(msg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Question);
        }

        #endregion

        #region EVENT METHODS

        /// <summary>
        /// Most handlers listen on JALBERIOGrid events. The mouse-up, end-edit, key-down and
        /// editing-control handlers listen directly on its inner DataGridView.
        /// </summary>
        private void _associateEvents()
        {
            _grdBACnetProfile.InnerGrid.CellMouseUp           += new DataGridViewCellMouseEventHandler(this.grdBACnetProfile_CellMouseUp);
            _grdBACnetProfile.OnCellDblClick                  += new JALBERIOGridCellEventHandler(this.grdBACnetProfile_OnCellDblClick);
            _grdBACnetProfile.OnSelectedCellChanged           += new JALBERIOGridCellEventHandler(this.grdBACnetProfile_OnSelectedCellChanged);
            _grdBACnetProfile.OnCellValueChanged              += new JALBERIOGridCellEventHandler(this.grdBACnetProfile_OnCellValueChanged);
            _grdBACnetProfile.OnCurrentRowChange              += new JALBERIOGridCellEventHandler(this.grdBACnetProfile_OnCurrentRowChange);
            _grdBACnetProfile.OnGridResize                    += new EventHandler(grdBACnetProfile_OnGridResize);
            _grdBACnetProfile.InnerGrid.CellEndEdit           += new DataGridViewCellEventHandler(this.grdBACnetProfile_CellEndEdit);
            _grdBACnetProfile.InnerGrid.KeyDown               += new KeyEventHandler(this.grdBACnetProfile_KeyDown);
            _grdBACnetProfile.InnerGrid.EditingControlShowing += new DataGridViewEditingControlShowingEventHandler(grdBACnetProfile_EditingControlShowing);
        }

        private void _configureHeaderCell(DataGridViewColumnHeaderCell headerCell)
        {
            JALBERIOGridCellStyle colStyles            = new JALBERIOGridCellStyle();

            colStyles.Font                        = new Font("Verdana",
                                                            8f,
                                                            FontStyle.Regular);


            headerCell.Style                      = colStyles;
        }

        /// <summary>
        /// Each menu item is named after its eMenuItem value, and that name is parsed back here.
        /// e.Row is the row the menu was built for.
        /// </summary>
        private void _cntxtMenu_ItemClick(object sender, RowEventArgs e)
        {

            ToolStripMenuItem clickedItem         = (ToolStripMenuItem)sender;
            eMenuItem eItem = (eMenuItem)Enum.Parse(typeof(eMenuItem), clickedItem.Name);

            JALBERIOGridRow addRow                     = null;
            bool ret;

            switch (eItem)
            {
                case eMenuItem.ExpandAll:
                    {
                        _expandCollapseProfile(true);
                        break;
                    }
                case eMenuItem.CollapseAll:
                    {
                        _expandCollapseProfile(false);
                        break;
                    }
                case eMenuItem.Add:
                    {
                        // ExceedLimit is asked by template type. A true result shows the limit
                        // message instead of adding.
                        ret = this.ExceedLimit(((IBACnetObjTemplate)e.Row.BoundItem).Type);                        
                        if (ret == false)
                        {
                            // The row starts with no bound item. CreateUIObject must bind the new
                            // object, otherwise _setCurrentObject(addRow) would not find an
                            // IFXBACnetObject to reselect.
                            addRow = new JALBERIOGridRow(e.Row, null);
                            this.CreateUIObject(addRow);
                            _addObjectToProfile(addRow);
                            _setCurrentObject(addRow);
                        }
                        else
                        {
                            ShowExceedLimitMsg(((IBACnetObjTemplate)e.Row.BoundItem).Name  
                                                    + "\r\n" + "objects limit has been reached.");
                        }
                        break;
                    }
                case eMenuItem.AddRange:
                    {
                        // ExceedLimit is checked once, before the range dialog opens.
                        ret = this.ExceedLimit(((IBACnetObjTemplate)e.Row.BoundItem).Type);
                        if (ret == false)
                        {
                            AddRangeFrm addRF = new AddRangeFrm(e.Row);
                            if (addRF.ShowDialog() == DialogResult.OK)
                            {
                                // Pending window messages, such as repaints left by the closed
                                // dialog, are processed before the rows are created.
                                System.Windows.Forms.Application.DoEvents();
                                for (int i = 0; i < addRF.objNums; i++)
                                {
                                    addRow = new JALBERIOGridRow(e.Row, null);
                                    this.CreateUIObject(addRow);
                                    _addObjectToProfile(addRow);
                                }
                                // Reselects the last row created in the loop.
                                _setCurrentObject(addRow);
                            }
                        }
                        else
                        {
                            ShowExceedLimitMsg(((IBACnetObjTemplate)e.Row.BoundItem).Name
                                                    + "\r\n" + "objects limit has been reached.");
                        }
                        break;
                    }
                case eMenuItem.Remove:
                    {
                        // The removed row still holds the removed object's type and id. The search
                        // in _setCurrentObject misses it and steps down, so removing id 4 selects
                        // id 3 when that exists.
                        _removeObject(e.Row, true);
                        _setCurrentObject(e.Row);
                        
                        break;
                    }
                case eMenuItem.RemoveAll:
                    {
                        // A template with no child list has nothing to remove.
                        if (e.Row.ChildrenNodes == null)
                            break;

                        bool allDelete = false;
                        // Children that were already tried are recorded here, so a child whose
                        // removal is refused is not offered again and the loop can end.
                        List<JALBERIOGridRow> triedRows = new List<JALBERIOGridRow>();

                        // Removing a row changes ChildrenNodes while it is being enumerated. So
                        // after each removal the scan starts again, and it ends only when every
                        // remaining child has a parent object or has already been tried once.
                        do
                        {
                            allDelete       = true;

                            foreach (JALBERIOGridRow child in e.Row.ChildrenNodes)
                            {
                                // Children that belong to a parent object are skipped, so only
                                // free-standing objects are removed.
                                ret = this.HasFatherObject((IFXBACnetObject)child.BoundItem);
                                if (ret == false && !triedRows.Contains(child))
                                {
                                    triedRows.Add(child);
                                    _removeObject(child, false);
                                    allDelete   = false;
                                    break;
                                }
                            }

                        } while (!allDelete);

                        // _removeObject ran with update false, so the grid is rebuilt once here
                        // instead of after every child.
                        this.UpdateUIProfile();

                        break;
                    }
                // The menu offers Rename only when the object has no father object, so
                // CanBeRenamed is the only check left here.
                case eMenuItem.Rename:
                    {
                        IFXBACnetObject fxBacObj              = (IFXBACnetObject)e.Row.BoundItem;

                        if (fxBacObj.CanBeRenamed)
                        {
                            e.Row.Cells[0].ReadOnly   = false;
                            _grdBACnetProfile.InnerGrid.BeginEdit(true);
                            this.ShowProperties();
                        }
                        break;
                    }

                case eMenuItem.FastMap:                    
                    {

                        this.CalendarFastMap(eBACnetItemType.Calendar);

                        break;
                    }
                default:
                    {
                        // Any menu name not handled above ends in an exception.
                        throw new Exception("Menu item not managed");
                    }
            }
        }

        /// <summary>
        /// Each round scans every row for an object with the stored type and id, and makes its name
        /// cell current. If none is found, the id is lowered by one. At id 0, _retriveCurrentType
        /// moves to the previous category and its child count. For example, AnalogInput 3 missing
        /// leads to trying 2, then 1, then 0, then the prior category.
        /// </summary>
        private void _setCurrentObject()
        {
           int objNameColumnIndx        = 0;
           bool found                   = false;
           IFXBACnetObject objFound     = null;

           try
            {
                while (true)
                {
                    foreach (JALBERIOGridRow row in _grdBACnetProfile.Rows)
                    {
                        if (row.BoundItem is IFXBACnetObject)
                        {
                            objFound                       = (IFXBACnetObject)row.BoundItem;
                            if (objFound.Type          == _currentType &&
                                objFound.Identifier    == _currentId    )
                            {
                                _grdBACnetProfile.CurrentCell   = _grdBACnetProfile.Rows[row.Index].Cells[objNameColumnIndx];
                                found                           = true;
                                break;
                            }
                        }
                        else
                            continue;
                    }

                    // Decrementing before retrying guarantees that each round tests a new id.
                    if (!found)
                    {
                        if (_currentId > 0)
                            _currentId--;
                        else
                        {
                            eBACnetObjectTypes prevType = _currentType;
                            _retriveCurrentType();
                            // No other type to move to, so the search stops here.
                            if (_currentType == prevType)
                                break;
                        }
                    }

                    if (found)
                        break;
                }
            }
            catch (Exception excp)
            {
                Console.WriteLine(excp.Message);
                // Row index 1 is used as the fallback selection when the search throws.
                _grdBACnetProfile.CurrentCell       = _grdBACnetProfile.Rows[1].Cells[objNameColumnIndx];
            }
        }

        /// <summary>
        /// Stores the row's object as the one to reselect, then runs the search. Template rows and
        /// rows with no bound object are ignored.
        /// </summary>
        private void _setCurrentObject(JALBERIOGridRow row)
        {
            if (row.BoundItem is IFXBACnetObject)
            {
                _currentId                      = ((IFXBACnetObject)row.BoundItem).Identifier;
                _currentType                    = ((IFXBACnetObject)row.BoundItem).Type;
                _setCurrentObject();
            }
        }

        /// <summary>
        /// Walks the template rows in grid order and remembers the last one whose type differs from
        /// _currentType, together with its child count. When the row for _currentType is reached,
        /// that remembered type and count become current. With templates Device (1 child) and
        /// AnalogInput (3 children), a search at AnalogOutput continues at AnalogInput, id 3. If no
        /// template matches, nothing changes and the caller stops.
        /// </summary>
        private void _retriveCurrentType()
        {
            eBACnetObjectTypes oldType          = eBACnetObjectTypes.Device;
            int oldId                           = 0;
            IBACnetObjTemplate objFound         = null;

            foreach(JALBERIOGridRow row in _grdBACnetProfile.Rows)
            {
                if (row.BoundItem is IBACnetObjTemplate)
                {
                    objFound                = (IBACnetObjTemplate)row.BoundItem;
                    if (objFound.Type != _currentType)
                    {
                        oldType             = ((IBACnetObjTemplate)row.BoundItem).Type;
                        if(row.ChildrenNodes != null)
                        {
                            oldId           = row.ChildrenNodes.Count;
                        }
                    }
                    else
                    {
                        _currentType        = oldType;
                        _currentId          = oldId;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The new row is inserted at the parent's index plus its current child count.
        /// ShowChildrenNodes then expands the parent so the row is visible.
        /// </summary>
        private void _addObjectToProfile(JALBERIOGridRow row)
        {
            int newRowIdx       = row.ParentNode.Index + row.ParentNode.ChildrenNodes.Count;

            _grdBACnetProfile.InsertRow(newRowIdx, row);
            row.ParentNode.ShowChildrenNodes();
        }

        /// <summary>
        /// The grid row is removed only when the RemoveObject delegate returns true. For
        /// EventEnrollment and Schedule objects, RemoveRelatedObject is also called. When update is
        /// true, the grid is reloaded from GetUIProfile.
        /// </summary>
        private void _removeObject(JALBERIOGridRow row, bool update)
        {
            IFXBACnetObject fxBacObject   = (IFXBACnetObject)row.BoundItem;
            bool ret                      = this.RemoveObject(fxBacObject);
            if (ret)
            {
                _grdBACnetProfile.RemoveRow(row);
            }

            if (fxBacObject.Type == eBACnetObjectTypes.EventEnrollment ||
                fxBacObject.Type == eBACnetObjectTypes.Schedule)
            {
                this.RemoveRelatedObject(fxBacObject);

                if (update)
                {
                    this.UpdateUIProfile();
                }
            }
        }

        /// <summary>
        /// Renaming requires an object row that allows renaming and has no father object. The
        /// Rename menu in GetContextMenu uses the same rule.
        /// </summary>
        private bool _objectCanBeRenamed(IFXBACnetObject fxBacObj)
        {
            bool ret                      = false;

            if (fxBacObj != null && fxBacObj.CanBeRenamed && !(this.HasFatherObject(fxBacObj)))
            {
                ret                       = true;
            }

            return ret;
        }

        /// <summary>
        /// Expands or collapses every row that has a child list. Rows without one are left
        /// untouched.
        /// </summary>
        private void _expandCollapseProfile(bool expand)
        {
            foreach (JALBERIOGridRow rootNode in _grdBACnetProfile.Rows)
            {
                if (rootNode.ChildrenNodes != null && expand)
                {
                    rootNode.ShowChildrenNodes();
                }
                if (rootNode.ChildrenNodes != null && !expand)
                {
                    rootNode.HideChildrenNodes();
                }
            }
        }

        #endregion

        #region ITableModel MEMBERS

        /// <summary>
        /// Every cell starts read-only in Verdana 8. Only the Identifier cell of a non-Device
        /// object is made editable here, and name cells are unlocked one edit at a time by the
        /// rename handlers. Template rows use LightGray as their selection color, so selecting them
        /// shows no highlight.
        /// </summary>
        JALBERIOGridCellStyle ITableModel.GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            IFXBACnetObject fxBacObj              = null;
            JALBERIOGridCellStyle cellStyle            = new JALBERIOGridCellStyle();
            Font cellFont                         = new Font("Verdana", 8f, FontStyle.Regular);

            cellStyle.Font                        = cellFont;
            cellStyle.SelectionBackColor          = Color.RoyalBlue;
            cellStyle.SelectionForeColor          = SystemColors.ControlText;
            cellStyle.ForeColor                   = Color.Black;
            cellStyle.ReadOnly                    = true;

            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                        {
                            cellStyle.BackColor = Color.LightGray;
                            cellStyle.SelectionBackColor = Color.LightGray;
                        }
                        else
                        {
                            fxBacObj              = (IFXBACnetObject)oJALBERIOGridRow.BoundItem;
                            // The name cell is greyed when the object can be neither removed nor
                            // renamed, or when it has a father object.
                            if ((!fxBacObj.CanBeRemoved && !fxBacObj.CanBeRenamed) || (this.HasFatherObject(fxBacObj)))
                            {
                                cellStyle.BackColor   = Color.LightGray;
                            }
                        }
                        break;
                    }
                case eUIBACnetProfileColumns.Identifier:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                        {
                            cellStyle.BackColor = Color.LightGray;
                            cellStyle.SelectionBackColor = Color.LightGray;
                        }
                        else
                        {
                            fxBacObj                = (IFXBACnetObject)oJALBERIOGridRow.BoundItem;

                            cellStyle.Alignment     = DataGridViewContentAlignment.MiddleCenter;

                            // the device object id cannot be changed
                            if (fxBacObj.Type == eBACnetObjectTypes.Device)
                                cellStyle.BackColor   = Color.LightGray;
                            else
                                cellStyle.ReadOnly    = false;
                        }

                        break;
                    }
                default:
                    throw new Exception("Not managed column");
            }
            return cellStyle;
        }

        int ITableModel.GetColumnCount()
        {
            // The count follows eUIBACnetProfileColumns, which currently gives two columns.
            return Enum.GetValues(typeof(eUIBACnetProfileColumns)).Length;
        }

        object ITableModel.GetColumnHeader(int column)
        {
            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    return EnumStringConverter.EnumToString(eUIBACnetProfileColumns.Object);


                case eUIBACnetProfileColumns.Identifier:
                    return EnumStringConverter.EnumToString(eUIBACnetProfileColumns.Identifier);

                default:
                    throw new Exception("Not managed column");
            }
        }

        /// <summary>
        /// Beyond returning the width, this sets the column's MinimumWidth and restyles its header
        /// font. A 500 px grid gives the Object column 385 and the Identifier column 110.
        /// </summary>
        int ITableModel.GetColumnWidth(int column)
        {
            int gridWidht             = _grdBACnetProfile.Size.Width;
            int colWidth              = 0;

            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        colWidth      = System.Convert.ToInt32(gridWidht * (OBJ_COL_PERCENT - OFFSET_PERCENT));
                        break;
                    }
                case eUIBACnetProfileColumns.Identifier:
                    {
                        colWidth      = System.Convert.ToInt32(gridWidht * ID_COL_PERCENT);
                        break;
                    }
                default:
                    throw new Exception("Not managed column");
            }
            _grdBACnetProfile.InnerGrid.Columns[column].MinimumWidth= colWidth;
            _configureHeaderCell(_grdBACnetProfile.InnerGrid.Columns[column].HeaderCell);
            return colWidth;
        }

        /// <summary>
        /// A null row builds the ExpandAll/CollapseAll menu on the Object header. A makeable
        /// template gets Add, AddRange, a separator and RemoveAll, and the Calendar template gets
        /// FastMap and RemoveAll. Objects that can be removed and renamed get Rename and Remove,
        /// while rename-only objects get Rename alone. Both object menus require no father object,
        /// and every other case returns null.
        /// </summary>
        ContextMenuStrip ITableModel.GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            ToolStripItem[] contextItems           = null;
            object row                             = null;
            ContextMenuStrip cntrlContMenu         = null;
            IFXBACnetObject fxBacObj;

            if (oJALBERIOGridRow != null)
            {
                row                        = oJALBERIOGridRow.BoundItem;
            }
            else
            {
                contextItems               = new ToolStripItem[] {
                                                new UIBACnetMenuItem(eMenuItem.ExpandAll.ToString(), EnumStringConverter.EnumToString(eMenuItem.ExpandAll), null, null, this._cntxtMenu_ItemClick),
                                                new UIBACnetMenuItem(eMenuItem.CollapseAll.ToString(), EnumStringConverter.EnumToString(eMenuItem.CollapseAll), null, null, this._cntxtMenu_ItemClick) };


                cntrlContMenu              = new ContextMenuStrip();
                cntrlContMenu.Items.AddRange(contextItems);
                DataGridViewHeaderCell hc  = _grdBACnetProfile.InnerGrid.Columns[0].HeaderCell;
                hc.ContextMenuStrip        = cntrlContMenu;
                hc.ToolTipText             = EXPAND_COLLAPSE_ALL_TOOL_TIP;
            }

            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        if (row is IBACnetObjTemplate)
                        {
                            if (((IBACnetObjTemplate)row).Makeable)
                            {
                                // Each item is given the row, which _cntxtMenu_ItemClick later
                                // receives as e.Row. RemoveAll is looked up by name in
                                // grdBACnetProfile_CellMouseUp to be enabled or disabled.
                                contextItems                = new ToolStripItem[4] {
                                                                  new UIBACnetMenuItem( eMenuItem.Add.ToString(),             EnumStringConverter.EnumToString(eMenuItem.Add),             UIBACnetResManager.RetriveImage("Add"), oJALBERIOGridRow, _cntxtMenu_ItemClick),
                                                                  new UIBACnetMenuItem( eMenuItem.AddRange.ToString(),        EnumStringConverter.EnumToString(eMenuItem.AddRange),        null,                                  oJALBERIOGridRow, _cntxtMenu_ItemClick),
                                                                  new ToolStripSeparator(),
                                                                  new UIBACnetMenuItem( eMenuItem.RemoveAll.ToString(),       EnumStringConverter.EnumToString(eMenuItem.RemoveAll),       UIBACnetResManager.RetriveImage("Remove"), oJALBERIOGridRow, _cntxtMenu_ItemClick)};
                            }
                            else
                            {
                                if (((IBACnetObjTemplate)row).Type == eBACnetObjectTypes.Calendar)
                                {
                                    contextItems        = new ToolStripItem[2] {
                                                                      new UIBACnetMenuItem( eMenuItem.FastMap.ToString(),         EnumStringConverter.EnumToString(eMenuItem.FastMap),         null, oJALBERIOGridRow, _cntxtMenu_ItemClick),
                                                                      new UIBACnetMenuItem( eMenuItem.RemoveAll.ToString(),       EnumStringConverter.EnumToString(eMenuItem.RemoveAll),       UIBACnetResManager.RetriveImage("Remove"), oJALBERIOGridRow, _cntxtMenu_ItemClick)};                                
                                }
                            }
                        }
                        else if (row is IFXBACnetObject)
                        {
                            fxBacObj                        = (IFXBACnetObject)row;
                            if ((fxBacObj.CanBeRemoved && fxBacObj.CanBeRenamed) && !(this.HasFatherObject(fxBacObj)))
                            {
                                contextItems                = new ToolStripItem[2] {
                                                                  new UIBACnetMenuItem( eMenuItem.Rename.ToString(),          EnumStringConverter.EnumToString(eMenuItem.Rename),   UIBACnetResManager.RetriveImage("Rename"), oJALBERIOGridRow, _cntxtMenu_ItemClick),
                                                                  new UIBACnetMenuItem( eMenuItem.Remove.ToString(),          EnumStringConverter.EnumToString(eMenuItem.Remove),   UIBACnetResManager.RetriveImage("Remove"), oJALBERIOGridRow, _cntxtMenu_ItemClick)};
                            }
                            else if (fxBacObj.CanBeRenamed && !(this.HasFatherObject(fxBacObj)))
                            {
                                contextItems                = new ToolStripItem[1] {
                                                                  new UIBACnetMenuItem( eMenuItem.Rename.ToString(),          EnumStringConverter.EnumToString(eMenuItem.Rename),   UIBACnetResManager.RetriveImage("Rename"), oJALBERIOGridRow, _cntxtMenu_ItemClick)};
                            }
                        }

                        if (contextItems != null)
                        {
                            cntrlContMenu               = new ContextMenuStrip();
                            cntrlContMenu.Items.AddRange(contextItems);
                        }

                        return cntrlContMenu;
                    }
                default:
                    return null;
            }
        }

        /// <summary>
        /// Template rows get a tree cell with their icon image and index 0, while object rows get
        /// no image and index 1. Names are capped at 20 characters. Identifier cells of objects are
        /// numeric uint cells limited to 0..4194303.
        /// </summary>
        DataGridViewCell ITableModel.GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            int indexImage                    = 0;
            Image img                         = null;
            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                            img = UIBACnetResManager.RetriveImage(((IBACnetObjTemplate)oJALBERIOGridRow.BoundItem).Icon);
                        else
                            indexImage++;

                        JALBERIOTreeGridCell tgcObj    = new JALBERIOTreeGridCell(img, indexImage);
                        tgcObj.MaxInputLength     = 20;

                        return tgcObj;
                    }
                case eUIBACnetProfileColumns.Identifier:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                            return new DataGridViewTextBoxCell();
                        else
                        {
                            DataGridViewNumericCell idCell = new DataGridViewNumericCell(typeof(uint));
                            idCell.MaximumValue = MAX_OBJ_ID_VALUE;
                            idCell.MinimumValue = MIN_OBJ_ID_VALUE;
                            idCell.MaxInputLength = MAX_OBJ_ID_VALUE.ToString().Length;
                            return idCell;
                        }
                    }
                default:
                    throw new Exception("Not managed column");
            }
        }

        /// <summary>
        /// A template shows the add-object hint when it is makeable and the cannot-create hint
        /// otherwise. Object names get an empty tooltip, and the Identifier column gets null.
        /// </summary>
        string ITableModel.GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            object row                            = null;
            String toolTip                        = String.Empty;

            if (oJALBERIOGridRow != null)
            {
                row                               = oJALBERIOGridRow.BoundItem;
            }

            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        if (row is IBACnetObjTemplate)
                        {
                            toolTip               = NOT_MAKEABLE_TMPL_TOOL_TIP;
                            if (((IBACnetObjTemplate)row).Makeable)
                            {
                                toolTip           = MAKEABLE_TMPL_TOOL_TIP;
                            }
                        }
                        return toolTip;
                    }
                case eUIBACnetProfileColumns.Identifier:
                    {
                        return null;
                    }
                default:
                    throw new Exception("Not managed column");
            }
        }

        /// <summary>
        /// Template rows show their name and an empty identifier. Object rows show their name and
        /// their integer Identifier.
        /// </summary>
        object ITableModel.GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            switch ((eUIBACnetProfileColumns)column)
            {
                case eUIBACnetProfileColumns.Object:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                            return ((IBACnetObjTemplate)oJALBERIOGridRow.BoundItem).Name;
                        else
                            return ((IFXBACnetObject)oJALBERIOGridRow.BoundItem).Name;
                    }
                case eUIBACnetProfileColumns.Identifier:
                    {
                        if (oJALBERIOGridRow.BoundItem is IBACnetObjTemplate)
                            return String.Empty;
                        else
                            return ((IFXBACnetObject)oJALBERIOGridRow.BoundItem).Identifier;
                    }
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
