namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class NumericRepresentationEditor
    {
        private void InitializeComponent()
        {
            this.lblUnit = new System.Windows.Forms.Label();
            this.chkValidity = new System.Windows.Forms.CheckBox();
            this.cboUnits = new System.Windows.Forms.ComboBox();
            this.txtUomLabel = new System.Windows.Forms.TextBox();
            this.numDecimals = new System.Windows.Forms.NumericUpDown();
            this.numMin = new System.Windows.Forms.NumericUpDown();
            this.numMax = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.numDecimals)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMax)).BeginInit();
            this.SuspendLayout();
            this.lblUnit.Location = new System.Drawing.Point(3, 6);
            this.lblUnit.Size = new System.Drawing.Size(60, 20);
            this.chkValidity.Location = new System.Drawing.Point(70, 3);
            this.chkValidity.Size = new System.Drawing.Size(120, 20);
            this.chkValidity.Text = "Validity range";
            this.chkValidity.CheckedChanged += new System.EventHandler(this.chkValidity_CheckedChanged);
            this.cboUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUnits.Location = new System.Drawing.Point(3, 30);
            this.cboUnits.Size = new System.Drawing.Size(120, 21);
            this.cboUnits.SelectedIndexChanged += new System.EventHandler(this.cboUnits_SelectedIndexChanged);
            this.txtUomLabel.Location = new System.Drawing.Point(130, 30);
            this.txtUomLabel.Size = new System.Drawing.Size(60, 20);
            this.txtUomLabel.TextChanged += new System.EventHandler(this.OnStatusChanged);
            this.numDecimals.Location = new System.Drawing.Point(3, 56);
            this.numDecimals.Size = new System.Drawing.Size(50, 20);
            this.numDecimals.ValueChanged += new System.EventHandler(this.OnStatusChanged);
            this.numMin.Location = new System.Drawing.Point(60, 56);
            this.numMin.Minimum = decimal.MinValue / 2;
            this.numMin.Maximum = decimal.MaxValue / 2;
            this.numMin.Size = new System.Drawing.Size(65, 20);
            this.numMin.ValueChanged += new System.EventHandler(this.OnStatusChanged);
            this.numMax.Location = new System.Drawing.Point(130, 56);
            this.numMax.Minimum = decimal.MinValue / 2;
            this.numMax.Maximum = decimal.MaxValue / 2;
            this.numMax.Size = new System.Drawing.Size(65, 20);
            this.numMax.ValueChanged += new System.EventHandler(this.OnStatusChanged);
            this.Controls.Add(this.lblUnit);
            this.Controls.Add(this.chkValidity);
            this.Controls.Add(this.cboUnits);
            this.Controls.Add(this.txtUomLabel);
            this.Controls.Add(this.numDecimals);
            this.Controls.Add(this.numMin);
            this.Controls.Add(this.numMax);
            this.Name = "NumericRepresentationEditor";
            this.Size = new System.Drawing.Size(200, 80);
            ((System.ComponentModel.ISupportInitialize)(this.numDecimals)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMax)).EndInit();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Label lblUnit;
        private System.Windows.Forms.CheckBox chkValidity;
        private System.Windows.Forms.ComboBox cboUnits;
        private System.Windows.Forms.TextBox txtUomLabel;
        private System.Windows.Forms.NumericUpDown numDecimals;
        private System.Windows.Forms.NumericUpDown numMin;
        private System.Windows.Forms.NumericUpDown numMax;
    }
}
