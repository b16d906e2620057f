/*
 * The constructor binds the grid to a MyTableModel and adds a row for each field, recursing into
 * structured fields so nested fields sit under their parent row. A field's value changes as soon
 * as its own editor, opened by double-click, returns OK, so this dialog's OK and Cancel only set
 * DialogResult. UnitsSystem is write-only; the stored measure system is pushed into numeric values
 * and passed to every field editor opened afterwards.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.UI.Editors.Items
{
    /// <summary>
    /// Dialog that shows the fields of a structured item in a grid and opens the editor of a
    /// non-structured field on double-click.
    /// </summary>
    internal class FrmStructItem : Form, IItemEditor
    {
        private JALBERIOGrid jalberioGrid1;
        private Label lblVarName;
        private Button btnCancel;
        private Button setValueBt;

        private IStructItem _item;
        private MyTableModel _tableModel;
        /// <summary>
        /// Until UnitsSystem is set this holds the default eMeasureSystem value, and editors opened
        /// before then get that value.
        /// </summary>
        private eMeasureSystem _measureSystem;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.jalberioGrid1 = new JALBERIO.UI.UserControls.TableDataGridView.JALBERIOGrid();
            this.lblVarName = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.setValueBt = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // jalberioGrid1
            // 
            this.jalberioGrid1.Location = new System.Drawing.Point(12, 28);
            this.jalberioGrid1.Name = "jalberioGrid1";
            this.jalberioGrid1.Size = new System.Drawing.Size(538, 337);
            this.jalberioGrid1.TabIndex = 0;
            this.jalberioGrid1.OnCellDblClick += new JALBERIOGridCellEventHandler(this.jalberioGrid1_CellDblClick);
            // 
            // lblVarName
            // 
            this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblVarName.Location = new System.Drawing.Point(12, 9);
            this.lblVarName.Name = "lblVarName";
            this.lblVarName.Size = new System.Drawing.Size(184, 16);
            this.lblVarName.TabIndex = 37;
            this.lblVarName.Text = "Value";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(470, 371);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(80, 24);
            this.btnCancel.TabIndex = 36;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // setValueBt
            // 
            this.setValueBt.Location = new System.Drawing.Point(376, 371);
            this.setValueBt.Name = "setValueBt";
            this.setValueBt.Size = new System.Drawing.Size(88, 23);
            this.setValueBt.TabIndex = 35;
            this.setValueBt.Text = "&OK";
            this.setValueBt.Click += new System.EventHandler(this.setValueBt_Click);
            // 
            // FrmStructItem
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(562, 404);
            this.Controls.Add(this.lblVarName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.setValueBt);
            this.Controls.Add(this.jalberioGrid1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximumSize = new System.Drawing.Size(568, 428);
            this.MinimumSize = new System.Drawing.Size(568, 428);
            this.Name = "FrmStructItem";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit Value";
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Stays null because the designer code adds nothing to it, so Dispose only reaches the
        /// base.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// One grid row per field, nested fields under their structure. The label keeps its
        /// default text when the item has a null or empty name.
        /// </summary>
        public FrmStructItem(IStructItem item)
        {
            InitializeComponent();
            if (item.Name != null && item.Name != "") this.lblVarName.Text = item.Name;
            _item = item;

            _tableModel = new MyTableModel();
            this.jalberioGrid1.TableModel = _tableModel;
            pAddRows(null, item.Fields);
        }

        public IValue Value
        {
            get
            {
                return _item.Value;
            }
        }

        public eMeasureSystem UnitsSystem
        {
            // Setting the system pushes it into every numeric field, nested structures included,
            // then refreshes the grid so it shows the new units.
            set
            {
                _measureSystem = value;
                pSetFieldsUoM(this._item.Fields);
                this.jalberioGrid1.RefreshAllValues();
            }
        }

        public void ShowEditor()
        {
            ShowDialog();
        }

        public System.Windows.Forms.Control ControlOwner
        {
            get { return this.Owner; }
            set { this.Owner = value as Form; }
        }

        public System.Windows.Forms.FormStartPosition StartPos
        {
            get { return this.StartPosition; }
            set { this.StartPosition = value; }
        }

        DialogResult IItemEditor.DialogResult
        {
            get
            {
                return this.DialogResult;
            }
        }

        private void setValueBt_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// parent is null for top-level fields. The walk is depth-first, adding a structure's own
        /// row before its fields, so fields A, S{x, y}, B give rows A, S, x, y, B.
        /// </summary>
        private void pAddRows(JALBERIOGridRow parent, IFieldItems fields)
        {
            foreach (IFieldItem field in fields)
            {
                JALBERIOGridRow row = this.jalberioGrid1.AddRow(parent, field);
                if (field is IStructItem)
                    pAddRows(row, (field as IStructItem).Fields);
            }
        }

        /// <summary>
        /// Structured fields are skipped here; only leaf values open an editor, and the field
        /// changes only when that editor returns OK.
        /// </summary>
        private void jalberioGrid1_CellDblClick(object sender, JALBERIOGridCellEventArgs e)
        {
            // If the bound item is not an IItem, the as-cast gives null and nothing opens.
            IItem item = e.BoundRow.BoundItem as IItem;
            if (item != null && item.Value != null && !(item.Value is IStructValue))
            {
                IItemEditor editor = new EditorFactory().CreateEditor(_measureSystem, item);
                // The factory can return null for a field it has no editor for, and the
                // double-click is then ignored.
                if (editor == null)
                    return;
                editor.ControlOwner = this;
                editor.ShowEditor();
                if (editor.DialogResult == DialogResult.OK)
                {
                    // The field takes the editor's value at once, before this dialog is confirmed
                    // or cancelled.
                    item.Value = editor.Value;
                    this.jalberioGrid1.RefreshAllValues();
                }
            }
        }

        /// <summary>
        /// Walks the same tree as pAddRows; numeric fields whose value is null are skipped.
        /// </summary>
        private void pSetFieldsUoM(IFieldItems fields)
        {
            foreach (IItem item in fields)
            {
                // The branch is chosen by the declared Type rather than the value, and a
                // struct-typed item is then cast to IStructItem to reach its fields.
                if (item.Type is IStructType)
                {
                    pSetFieldsUoM((item as IStructItem).Fields);
                }
                else if (item.Type is INumericType && item.Value != null)
                {
                    (item.Value as INumericValue).System = _measureSystem;
                }
            }
        }
    }
}
