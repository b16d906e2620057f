/*
 * Dialog that hosts the selector tabs and turns the user's choice into a result. OK accepts only a
 * Completed result from the tab manager; otherwise the dialog stays open with nothing stored.
 * Cancel, Escape or closing the window leave the result null, which GetResult reports as
 * CancelByUser. Closing disposes the tab container passed to the constructor, so that container
 * cannot serve another dialog.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Engine;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI
{
    /// <summary>
    /// The selector dialog: the tab list and page of TemplateAppUIManager, with OK and Cancel.
    /// </summary>
    internal class BaseForm : Form
    {
        IApplicationSelectorResult _result;

        private Controls.TemplateAppUIManager _uiManager;
        private Button _btnOk;
        private Button _btnCancel;

        public BaseForm(TabContainerBase tabContainer)
        {
            InitializeComponent();
            // Start has to follow InitializeComponent, which creates _uiManager.
            _uiManager.Start(tabContainer);
        }

        public IApplicationSelectorResult GetResult()
        {
            if (_result == null)
                return new Result(eResultStatus.CancelByUser, eTabModel.Unknown);
            return _result;
        }

        private void _btnOk_Click(object sender, EventArgs e)
        {
            _uiManager.CheckConsistence();
            _result = _uiManager.GetResult();
            if (_result.Status != eResultStatus.Completed)
            {
                _result = null;
                return;
            }
            DialogResult = DialogResult.OK;
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            _result = null;
            DialogResult = DialogResult.Cancel;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            _uiManager.TabContainer.Dispose();
            base.OnFormClosed(e);
        }

        private void InitializeComponent()
        {
            this._uiManager = new JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI.Controls.TemplateAppUIManager();
            this._btnOk = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this._uiManager.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this._uiManager.Location = new System.Drawing.Point(8, 8);
            this._uiManager.Name = "_uiManager";
            this._uiManager.Size = new System.Drawing.Size(786, 384);
            this._uiManager.TabIndex = 0;
            this._btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnOk.Location = new System.Drawing.Point(616, 402);
            this._btnOk.Name = "_btnOk";
            this._btnOk.Size = new System.Drawing.Size(86, 26);
            this._btnOk.TabIndex = 1;
            this._btnOk.Text = "&Ok";
            this._btnOk.Click += new System.EventHandler(this._btnOk_Click);
            this._btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this._btnCancel.Location = new System.Drawing.Point(708, 402);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(86, 26);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "&Cancel";
            this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
            this.AcceptButton = this._btnOk;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(802, 436);
            this.Controls.Add(this._uiManager);
            this.Controls.Add(this._btnOk);
            this.Controls.Add(this._btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "BaseForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Application Selector";
            this.ResumeLayout(false);
        }
    }
}
