/*
 * Dialog with two radio buttons, one for SI and one for US units. The constructor checks the
 * button that matches the given system. OK copies the checked button back into UnitOfMeasure and
 * closes with DialogResult.OK; Cancel closes without changing it.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types.UI
{
    /// <summary>
    /// Lets the user pick the measure system values are shown in. UnitOfMeasure keeps the system
    /// the dialog was opened with unless OK is pressed.
    /// </summary>
    public class FrmUnits : Form
    {
        private GroupBox grpUnits;
        private RadioButton rdbSI;
        private RadioButton rdbUS;
        private Button btnOK;
        private Button btnCancel;
        private System.ComponentModel.IContainer components = null;

        private MeasureSystem _unitOfMeasure;

        public FrmUnits(MeasureSystem unitOfMeasure)
        {
            InitializeComponent();
            _unitOfMeasure = unitOfMeasure;
            // Any system other than US shows SI checked, so exactly one button is on.
            rdbUS.Checked = (unitOfMeasure == MeasureSystem.US);
            rdbSI.Checked = !rdbUS.Checked;
        }

        public MeasureSystem UnitOfMeasure
        {
            get { return _unitOfMeasure; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Set before closing, so a caller that gets OK from ShowDialog reads the new system.
            _unitOfMeasure = rdbUS.Checked ? MeasureSystem.US : MeasureSystem.SI;
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Pressing Esc also reaches this handler, because btnCancel is the form's
            // CancelButton.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.grpUnits = new System.Windows.Forms.GroupBox();
            this.rdbSI = new System.Windows.Forms.RadioButton();
            this.rdbUS = new System.Windows.Forms.RadioButton();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.grpUnits.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpUnits
            // 
            this.grpUnits.Controls.Add(this.rdbSI);
            this.grpUnits.Controls.Add(this.rdbUS);
            this.grpUnits.Location = new System.Drawing.Point(8, 8);
            this.grpUnits.Name = "grpUnits";
            this.grpUnits.Size = new System.Drawing.Size(200, 72);
            this.grpUnits.TabIndex = 0;
            this.grpUnits.TabStop = false;
            this.grpUnits.Text = "Unit of measure";
            // 
            // rdbSI
            // 
            this.rdbSI.Location = new System.Drawing.Point(16, 20);
            this.rdbSI.Name = "rdbSI";
            this.rdbSI.Size = new System.Drawing.Size(170, 20);
            this.rdbSI.TabIndex = 0;
            this.rdbSI.Text = "SI (metric)";
            // 
            // rdbUS
            // 
            this.rdbUS.Location = new System.Drawing.Point(16, 44);
            this.rdbUS.Name = "rdbUS";
            this.rdbUS.Size = new System.Drawing.Size(170, 20);
            this.rdbUS.TabIndex = 1;
            this.rdbUS.Text = "US (imperial)";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(8, 88);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(72, 24);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "&OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(136, 88);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 24);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // FrmUnits
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(216, 120);
            this.Controls.Add(this.grpUnits);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FrmUnits";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Units";
            this.grpUnits.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
