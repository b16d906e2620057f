/*
 * Shows a modal dialog for one number, limited to the given minimum, maximum and step, with an
 * optional Invalid check box. The full constructor sets the limits and labels and whether Invalid
 * is offered. Value reads the number back, or float.NaN while Invalid is checked, and clamps
 * numbers written to it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.Skin.Core.UI
{
    /// <summary>
    /// Modal dialog that edits one numeric value within the limits of its UnitsAttribute; a unit
    /// that allows invalid values offers an Invalid check box, which gives float.NaN.
    /// </summary>
    public class EditValue : Form
    {
        private NumericUpDown nudValue;
        private Label lblName;
        private Label lblUnits;
        private Label lblRange;
        private CheckBox chkInvalid;
        private Button btnOK;
        private Button btnCancel;
        private IContainer components;

        /// <summary>
        /// Set only by the full constructor; the parameterless one leaves it false, so Value never
        /// returns NaN then.
        /// </summary>
        private bool mHasInvalid;

        public EditValue()
        {
            InitializeComponent();
        }

        public EditValue(string name, float min, float max, float step, int decimals, string units, bool hasInvalid)
            : this()
        {
            mHasInvalid = hasInvalid;

            Text = name;
            lblName.Text = name;
            lblUnits.Text = units;
            nudValue.DecimalPlaces = decimals;
            nudValue.Minimum = (decimal)min;
            nudValue.Maximum = (decimal)max;
            // A step of 0 or less keeps the control's own increment.
            if (step > 0)
            {
                nudValue.Increment = (decimal)step;
            }
            lblRange.Text = string.Format("[{0} .. {1}]", min, max);
            chkInvalid.Visible = hasInvalid;
        }

        /// <summary>
        /// The edited value; float.NaN when Invalid is checked.
        /// </summary>
        public float Value
        {
            get
            {
                // The check box alone gives NaN only when Invalid was offered.
                if (mHasInvalid && chkInvalid.Checked)
                {
                    return float.NaN;
                }
                return (float)nudValue.Value;
            }
            set
            {
                if (float.IsNaN(value))
                {
                    // NaN checks Invalid only if it is offered; otherwise the box stays clear and
                    // the shown number is unchanged.
                    chkInvalid.Checked = mHasInvalid;
                    return;
                }
                chkInvalid.Checked = false;
                // A value read outside the limits is shown at the nearest limit.
                decimal val = (decimal)value;
                if (val < nudValue.Minimum) val = nudValue.Minimum;
                if (val > nudValue.Maximum) val = nudValue.Maximum;
                nudValue.Value = val;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblName = new Label();
            this.nudValue = new NumericUpDown();
            this.lblUnits = new Label();
            this.lblRange = new Label();
            this.chkInvalid = new CheckBox();
            this.btnOK = new Button();
            this.btnCancel = new Button();
            ((ISupportInitialize)this.nudValue).BeginInit();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lblName.Location = new Point(12, 9);
            this.lblName.Name = "lblName";
            this.lblName.Size = new Size(268, 18);
            this.lblName.TabIndex = 0;
            // 
            // nudValue
            // 
            this.nudValue.Location = new Point(12, 32);
            this.nudValue.Name = "nudValue";
            this.nudValue.Size = new Size(150, 21);
            this.nudValue.TabIndex = 1;
            this.nudValue.TextAlign = HorizontalAlignment.Right;
            // 
            // lblUnits
            // 
            this.lblUnits.Location = new Point(168, 34);
            this.lblUnits.Name = "lblUnits";
            this.lblUnits.Size = new Size(112, 18);
            this.lblUnits.TabIndex = 2;
            // 
            // lblRange
            // 
            this.lblRange.Location = new Point(12, 58);
            this.lblRange.Name = "lblRange";
            this.lblRange.Size = new Size(268, 18);
            this.lblRange.TabIndex = 3;
            // 
            // chkInvalid
            // 
            this.chkInvalid.Location = new Point(12, 80);
            this.chkInvalid.Name = "chkInvalid";
            this.chkInvalid.Size = new Size(150, 20);
            this.chkInvalid.TabIndex = 4;
            this.chkInvalid.Text = "Invalid";
            this.chkInvalid.CheckedChanged += new EventHandler(this.chkInvalid_CheckedChanged);
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = DialogResult.OK;
            this.btnOK.Location = new Point(124, 108);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new Size(75, 24);
            this.btnOK.TabIndex = 5;
            this.btnOK.Text = "&OK";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.btnCancel.Location = new Point(205, 108);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(75, 24);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "&Cancel";
            // 
            // EditValue
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new Size(292, 142);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.nudValue);
            this.Controls.Add(this.lblUnits);
            this.Controls.Add(this.lblRange);
            this.Controls.Add(this.chkInvalid);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "EditValue";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            ((ISupportInitialize)this.nudValue).EndInit();
            this.ResumeLayout(false);
        }

        private void chkInvalid_CheckedChanged(object sender, EventArgs e)
        {
            // The number keeps its last value while disabled, but Value ignores it as long as
            // Invalid is checked.
            nudValue.Enabled = !chkInvalid.Checked;
        }
    }
}
