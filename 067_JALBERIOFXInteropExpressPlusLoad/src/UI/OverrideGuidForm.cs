/*
 * Dialog that hosts a register-template control, initialised from the given path, with Ok and
 * Cancel buttons. The Ok handler raises a flag before setting DialogResult.OK. The FormClosing
 * handler forces Cancel for any close that did not start from Ok, such as the title-bar close box
 * or Escape through CancelButton.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI
{
    public class OverrideGuidForm : Form
    {        
        /// <summary>
        /// Set only by the Ok handler and read in FormClosing to tell an Ok close from every other
        /// way of closing.
        /// </summary>
        bool _userRequestCloseFromButtons = false;

        private Controls.TabRegisterTemplate tabRegisterTemplate1;
        private Button _btnCancel;
        private Button _btnOk;
        private Label _lbOverLapLabel;
        private System.ComponentModel.IContainer components = null;

        public OverrideGuidForm(string path)
        {
            InitializeComponent();

            FormClosing += new FormClosingEventHandler(OverrideGuidForm_FormClosing);

            // Runs after InitializeComponent, because the control only exists once the designer
            // code has created it.
            tabRegisterTemplate1.Init(path, false, false);
            
        }

        void OverrideGuidForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Any close without the flag, including the Cancel button, which has no click handler
            // of its own, ends with DialogResult.Cancel.
            if (!_userRequestCloseFromButtons)
            {
                this.DialogResult = DialogResult.Cancel;

            }
        }

        private void _btnOk_Click(object sender, EventArgs e)
        {
            _userRequestCloseFromButtons = true;
            this.DialogResult = DialogResult.OK;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tabRegisterTemplate1 = new JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls.TabRegisterTemplate();
            this._btnCancel = new System.Windows.Forms.Button();
            this._btnOk = new System.Windows.Forms.Button();
            this._lbOverLapLabel = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // tabRegisterTemplate1
            // 
            this.tabRegisterTemplate1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tabRegisterTemplate1.Location = new System.Drawing.Point(23, 12);
            this.tabRegisterTemplate1.Name = "tabRegisterTemplate1";
            this.tabRegisterTemplate1.Size = new System.Drawing.Size(522, 334);
            this.tabRegisterTemplate1.TabIndex = 1;
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(468, 358);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(86, 26);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "&Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            // 
            // _btnOk
            // 
            this._btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnOk.Location = new System.Drawing.Point(376, 357);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(86, 26);
            this._btnOk.TabIndex = 5;
            this._btnOk.Text = "&Ok";
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new System.EventHandler(this._btnOk_Click);
            // 
            // _lbOverLapLabel
            // 
            this._lbOverLapLabel.AutoSize = true;
            this._lbOverLapLabel.Location = new System.Drawing.Point(20, 19);
            this._lbOverLapLabel.Name = "_lbOverLapLabel";
            this._lbOverLapLabel.Size = new System.Drawing.Size(115, 13);
            this._lbOverLapLabel.TabIndex = 7;
            this._lbOverLapLabel.Text = "Select a template type:";
            // 
            // OverrideGuidForm
            // 
            this.AcceptButton = this._btnOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(566, 391);
            this.Controls.Add(this._lbOverLapLabel);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnOk);
            this.Controls.Add(this.tabRegisterTemplate1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Name = "OverrideGuidForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Override Guid ";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
