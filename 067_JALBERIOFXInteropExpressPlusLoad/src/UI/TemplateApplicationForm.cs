/*
 * Dialog for creating a new template. The constructor loads the categories from the model file and
 * passes them to the new-template control. It wires the control's Validate event so that Ok, which
 * starts disabled, is enabled only while the control reports a valid state. The outcome is kept in
 * _result: Ok stores the control's result, and Cancel stores a CancelByUser result. Any other
 * close stores a CancelByUser result in FormClosing. Callers read the outcome through GetResult
 * after the dialog closes.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI
{
    public class TemplateApplicationForm : Form
    {
        Utility.DefaultCategories _categories;
        bool _userRequestCloseFromButtons = false;
        /// <summary>
        /// Null until Ok, Cancel or FormClosing assigns it; calling GetResult before the form
        /// closes can return null.
        /// </summary>
        IApplicationSelectorResult _result = null;

        private Controls.TabNewTemplate tabNewTemplate1;
        private Button _btnCancel;
        private Button _btnOk;
        private System.ComponentModel.IContainer components = null;

        public TemplateApplicationForm(string appModelXmlFile)
        {
            InitializeComponent();

            tabNewTemplate1.Validate += new EventHandler(NewTemplate_Validation);
            FormClosing += new FormClosingEventHandler(TemplateApplicationForm_FormClosing);

            if (System.IO.File.Exists(appModelXmlFile))
            {
                _categories = new Utility.DefaultCategories(appModelXmlFile);
            }
            else
            {
                // The check runs before Init, so the control is never given categories from a file
                // that does not exist.
                throw new System.IO.FileNotFoundException("Application model file not found: " + appModelXmlFile);
            }

            tabNewTemplate1.Init(_categories);
        }

        /// <summary>
        /// Get the result
        /// </summary>
        /// <returns></returns>
        public IApplicationSelectorResult GetResult()
        {
            return _result;
        }

        void NewTemplate_Validation(object sender, EventArgs e)
        {
            // Re-evaluated on each Validate event, so Ok follows the control's latest validity
            // instead of a one-time check.
            _btnOk.Enabled = tabNewTemplate1.IsValid();
        }

        void TemplateApplicationForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Ok and Cancel both assign _result before the form closes, so only closes by other
            // means reach this branch. Those closes record ApplicationFromTemplate as the tab
            // model, while Cancel records NewTemplate.
            if (_result == null)
            {
                this.DialogResult = DialogResult.Cancel;

                //If it arrives here the user has closed forms using X button or something
                this._result = new Result(eResultStatus.CancelByUser, eTabModel.ApplicationFromTemplate);
            }
        }

        private void _btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;

            // Setting DialogResult closes the modal form only after this handler returns, so
            // _result is already set by the time FormClosing runs.
            this._result = tabNewTemplate1.GetResult();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            this._userRequestCloseFromButtons = true;

            this.DialogResult = DialogResult.Cancel;

            this._result = new Result(eResultStatus.CancelByUser, eTabModel.NewTemplate);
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
            this._btnCancel = new System.Windows.Forms.Button();
            this._btnOk = new System.Windows.Forms.Button();
            this.tabNewTemplate1 = new JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls.TabNewTemplate();
            this.SuspendLayout();
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(427, 312);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(86, 26);
            this._btnCancel.TabIndex = 1;
            this._btnCancel.Text = "&Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            // 
            // _btnOk
            // 
            this._btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnOk.Enabled = false;
            this._btnOk.Location = new System.Drawing.Point(335, 312);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(86, 26);
            this._btnOk.TabIndex = 2;
            this._btnOk.Text = "&Ok";
            this._btnOk.UseVisualStyleBackColor = true;
            this._btnOk.Click += new System.EventHandler(this._btnOk_Click);
            // 
            // tabNewTemplate1
            // 
            this.tabNewTemplate1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tabNewTemplate1.Location = new System.Drawing.Point(-2, 0);
            this.tabNewTemplate1.Name = "tabNewTemplate1";
            this.tabNewTemplate1.Size = new System.Drawing.Size(530, 301);
            this.tabNewTemplate1.TabIndex = 0;
            // 
            // TemplateApplicationForm
            // 
            this.AcceptButton = this._btnOk;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(525, 343);
            this.Controls.Add(this._btnOk);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this.tabNewTemplate1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TemplateApplicationForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "New Template";
            this.ResumeLayout(false);
        }
    }
}
