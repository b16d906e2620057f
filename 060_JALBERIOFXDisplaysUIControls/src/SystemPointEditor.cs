/*
 * Edits a system data point's label, password level and min/max range in a dialog built on
 * PointEditor. OnShowDialog casts the editor's point to ISystemDataPoint, fills the controls
 * through InitializeView, then shows the base dialog. While IsInitializing is set, the change
 * handlers skip validation, so loading values raises no errors. After loading, each edit
 * recomputes IsValid and the error icons. Only the OK click writes control values back to the
 * point.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    ///  Defines the dialog to handle the system point editing
    /// </summary>
    public class SystemPointEditor : PointEditor
    {
        #region Private Data

        private ISystemDataPoint mPoint;
        private Label label1;
        private AccountLevelsComboBox cboAccountLevels;
        private Label lblAccountLevel;
        private JALBERIO.UI.Controls.NumericUpDown txtMin;
        private Label label3;
        private Label label4;
        private JALBERIO.UI.Controls.NumericUpDown txtMax;
        private DisplayTextbox txtPointName;
        private ToolTip ttMain;
        private IContainer components = null;

        #endregion

        #region Construction

        /// <summary>Initializes the SystemPointEditor</summary>
        public SystemPointEditor()
        {
            InitializeComponent();
        }

        #endregion

        #region PointEditor Members

        /// <summary>Overrides PointEditor.OnShowDialog</summary>
        protected override System.Windows.Forms.DialogResult OnShowDialog()
        {
            // The cast throws InvalidCastException if the data point is not an ISystemDataPoint,
            // and it must come before InitializeView, which reads mPoint throughout.
            mPoint = (ISystemDataPoint)Point.DataPoint;
            
            InitializeView();
            return base.OnShowDialog();
        }

        #endregion

        #region Private Methods

        /// <summary>Initializes the view</summary>
        private void InitializeView()
        {
            // Set before filling the controls so the TextChanged and ValueChanged events raised by
            // these assignments skip validation; it is cleared again once every value is loaded.
            IsInitializing = true;

            // PointName
            txtPointName.CharactersController = Display.CharactersInfo;
            // A label longer than the display limit is cut, e.g. 20 characters with
            // MaxStringLength 16 keeps the first 16, so the loaded text already fits the MaxLength
            // set below.
            if (mPoint.PointLabel.Length > Display.MaxStringLength)
                txtPointName.Text = mPoint.PointLabel.Substring(0, Display.MaxStringLength);
            else
                txtPointName.Text = mPoint.PointLabel;
            txtPointName.MaxLength = Display.MaxStringLength;

            cboAccountLevels.SetLevels(Application.AvailablePasswordLevels);
            cboAccountLevels.SelectedAccountLevel = mPoint.PasswordLevel;
            // Enabled only when the display supports passwords and at least one account exists,
            // but visible whenever passwords are supported, so the combo can show disabled.
            cboAccountLevels.Enabled = Display.SupportsPasswords && Application.Accounts.Count > 0;
            lblAccountLevel.Enabled = Display.SupportsPasswords && Application.Accounts.Count > 0;
            cboAccountLevels.Visible = Display.SupportsPasswords;
            lblAccountLevel.Visible = Display.SupportsPasswords;

            // Both spinners share the referenced item's bounds, and these are set before the
            // values below so the point's min and max are placed in that range rather than the
            // designer's initial one.
            txtMin.Minimum = (decimal)mPoint.ReferencedItem.Min;
            txtMax.Minimum = (decimal)mPoint.ReferencedItem.Min;
            txtMin.Maximum = (decimal)mPoint.ReferencedItem.Max;
            txtMax.Maximum = (decimal)mPoint.ReferencedItem.Max;

            // For an item with Min 0 and Max 100 this gives "Admitted range is 0 to 100".
            string toolTipText = String.Format("Admitted range is {0} to {1}", mPoint.ReferencedItem.Min, mPoint.ReferencedItem.Max);
            ttMain.SetToolTip(txtMin,toolTipText);
            ttMain.SetToolTip(txtMax, toolTipText);

            txtMin.Value = (decimal)mPoint.Min;
            txtMax.Value = (decimal)mPoint.Max;

            IsInitializing = false;
        }

        /// <summary>Handles the ValueChanged event of the  txtMin/txtMax object</summary>
        private void MinMax_ValueChanged(object sender, EventArgs e)
        {
            // Both spinners route here, so the sender is the spinner that changed and receives any
            // error icon.
            ValidateMinMax(sender as Control);
        }
        private void ValidateMinMax(Control sender)
        {
            if (!IsInitializing)
            {
                // Recomputes IsValid for the whole form before the per-control error is set; equal
                // values pass, e.g. Min 5 and Max 5 is valid while Min 6 and Max 5 shows the
                // error.
                CheckConsistence();

                // Checks that Max > Min
                bool isValid = txtMax.Value >= txtMin.Value;
                if (!isValid)
                    errProvider.SetError(sender, "Max value must be greater than Min value.");
                else
                    errProvider.SetError(sender, null);
            }
        }

        #endregion

        /// <summary>
        /// The only place the point is modified, so closing any other way leaves it as it was;
        /// decimal spinner values are converted back to double.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            mPoint.Min = (double)txtMin.Value;
            mPoint.Max = (double)txtMax.Value;
            mPoint.PasswordLevel = cboAccountLevels.SelectedAccountLevel;
            mPoint.PointLabel = txtPointName.Text;
        }

        private void txtPointName_TextChanged(object sender, EventArgs e)
        {
            if (!IsInitializing)
            {
                CheckConsistence();

                bool isValid = true;
                if (!isValid)
                    errProvider.SetError(txtPointName, "Please provide a point name");
                else
                    errProvider.SetError(txtPointName, null);
            }
        }

        /// <summary>
        /// IsValid combines the name check with Max &gt;= Min.
        /// </summary>
        private void CheckConsistence()
        {
            if (!IsInitializing)
            {
                bool isValid = true;

                // Checks that Max > Min
                bool isValid2 = txtMax.Value >= txtMin.Value;

                IsValid = isValid && isValid2;
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The container holds the tooltip created in InitializeComponent, so disposing it
            // releases that component with the form.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label1 = new System.Windows.Forms.Label();
            this.cboAccountLevels = new JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox();
            this.lblAccountLevel = new System.Windows.Forms.Label();
            this.txtMin = new JALBERIO.UI.Controls.NumericUpDown();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtMax = new JALBERIO.UI.Controls.NumericUpDown();
            this.txtPointName = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            this.ttMain = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtMin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtMax)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Enabled = true;
            this.btnOk.Location = new System.Drawing.Point(122, 183);
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(203, 183);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(61, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Point &Name";
            // 
            // cboAccountLevels
            // 
            this.cboAccountLevels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAccountLevels.FormattingEnabled = true;
            this.cboAccountLevels.Location = new System.Drawing.Point(12, 65);
            this.cboAccountLevels.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.cboAccountLevels.Name = "cboAccountLevels";
            this.cboAccountLevels.Size = new System.Drawing.Size(266, 21);
            this.cboAccountLevels.TabIndex = 4;
            // 
            // lblAccountLevel
            // 
            this.lblAccountLevel.AutoSize = true;
            this.lblAccountLevel.Location = new System.Drawing.Point(12, 47);
            this.lblAccountLevel.Name = "lblAccountLevel";
            this.lblAccountLevel.Size = new System.Drawing.Size(71, 13);
            this.lblAccountLevel.TabIndex = 5;
            this.lblAccountLevel.Text = "&Account level";
            // 
            // errProvider
            // 
            this.errProvider.SetIconPadding(this.txtMin, 5);
            // 
            // txtMin
            // 
            this.txtMin.Location = new System.Drawing.Point(12, 106);
            this.txtMin.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtMin.Maximum = new decimal(new int[] {
            10,
            0,
            0,
            0});
            this.txtMin.Name = "txtMin";
            this.txtMin.Size = new System.Drawing.Size(266, 21);
            this.txtMin.TabIndex = 6;
            this.txtMin.ValueChanged += new System.EventHandler(this.MinMax_ValueChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 88);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(23, 13);
            this.label3.TabIndex = 7;
            this.label3.Text = "Mi&n";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(12, 128);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(27, 13);
            this.label4.TabIndex = 9;
            this.label4.Text = "Ma&x";
            // 
            // errProvider
            // 
            this.errProvider.SetIconPadding(this.txtMax, 5);
            // 
            // txtMax
            // 
            this.txtMax.Location = new System.Drawing.Point(12, 146);
            this.txtMax.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtMax.Name = "txtMax";
            this.txtMax.Size = new System.Drawing.Size(266, 21);
            this.txtMax.TabIndex = 8;
            this.txtMax.ValueChanged += new System.EventHandler(this.MinMax_ValueChanged);
            // 
            // txtPointName
            // 
            this.txtPointName.CharactersController = null;
            this.txtPointName.EditingControlDataGridView = null;
            this.txtPointName.EditingControlFormattedValue = "";
            this.txtPointName.EditingControlRowIndex = 0;
            this.txtPointName.EditingControlValueChanged = false;
            this.txtPointName.Location = new System.Drawing.Point(13, 26);
            this.txtPointName.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtPointName.Name = "txtPointName";
            this.txtPointName.ShowError = true;
            this.txtPointName.Size = new System.Drawing.Size(265, 21);
            this.txtPointName.TabIndex = 10;
            this.txtPointName.TextChanged += new System.EventHandler(this.txtPointName_TextChanged);
            // 
            // SystemPointEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(309, 218);
            this.Controls.Add(this.txtPointName);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.txtMax);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtMin);
            this.Controls.Add(this.lblAccountLevel);
            this.Controls.Add(this.cboAccountLevels);
            this.Controls.Add(this.label1);
            this.Name = "SystemPointEditor";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Edit System Point";
            this.Controls.SetChildIndex(this.btnOk, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.cboAccountLevels, 0);
            this.Controls.SetChildIndex(this.lblAccountLevel, 0);
            this.Controls.SetChildIndex(this.txtMin, 0);
            this.Controls.SetChildIndex(this.label3, 0);
            this.Controls.SetChildIndex(this.txtMax, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.txtPointName, 0);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtMin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.txtMax)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #endregion
    }
}
