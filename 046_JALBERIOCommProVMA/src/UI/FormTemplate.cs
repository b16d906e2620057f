/*
 * Provides a base wizard page form with Back, Next and Cancel buttons. Each button routes to a
 * virtual OnBack, OnNext or OnCancel method, which closes the form and records a PageResult. The
 * recorded value is then exposed through WizardPageResult. Derived pages can override these
 * methods and reach the buttons through protected properties.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.CommPro.VMA.Interfaces;

namespace JALBERIO.CommPro.VMA.UI {
    public class FormTemplate : Form {
        #region forms

        IFxVMAWizardManager _wizardManager;
        protected PageResult _wizardPageResult;

        /// <summary>
        /// Replaces the designer texts "&lt; Back", "Next &gt;" and "Cancel" with localized
        /// strings. The constructor taking a wizard manager skips this step, so its buttons keep
        /// the designer texts.
        /// </summary>
        public FormTemplate() {
            InitializeComponent();
            _initializeControls();
        }

        /// <summary>
        /// The result starts as eCancel, so a page that closes without any button handler running
        /// reports cancel.
        /// </summary>
        public FormTemplate(IFxVMAWizardManager p) {
            InitializeComponent();
            this._wizardManager = p;
            _wizardPageResult = PageResult.eCancel;
        }

        #region Forms Methods
        private void _initializeControls() {
            _btnGo.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FRM_TEMPLATE_BTN_GO.ToString());
            _btnMainBack.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FRM_TEMPLATE_BTN_MAIN_BACK.ToString());
            _btnCancel.Text = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FRM_TEMPLATE_BTN_CANCEL.ToString());
        }

        /// <summary>
        /// Overrides can validate before calling base. The base version closes the form and stores
        /// eNext for WizardPageResult to return.
        /// </summary>
        public virtual void OnNext() {
            this.Close();
            _wizardPageResult = PageResult.eNext;
        }


        public virtual void OnBack() {
            this.Close();
            _wizardPageResult = PageResult.eBack;
        }

        public virtual void OnCancel() {
            this.Close();
            _wizardPageResult = PageResult.eCancel;
        }
        #endregion

        #region properties
        public PageResult WizardPageResult {
            get { return _wizardPageResult; }
        }

        /// <summary>
        /// All three navigation buttons are created disabled, so derived pages must enable them
        /// through these properties.
        /// </summary>
        protected Button ButtonBack {
            get { return _btnMainBack; }
        }
        protected Button ButtonCancel {
            get { return _btnCancel; }
        }
        protected Button ButtonNext {
            get { return _btnGo; }
        }
        #endregion

        #endregion

        #region gui
        private void _btnGo_Click(object sender, EventArgs e) {
            OnNext();
        }

        private void _btnMainBack_Click(object sender, EventArgs e) {
            OnBack();
        }

        private void _btnCancel_Click(object sender, EventArgs e) {
            OnCancel();
        }

        /// <summary>
        /// Disposes the designer component container before the base Form cleanup.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        private IContainer components = null;
        protected Button btnMainCanc;
        protected Button btnMainNext;
        protected Label lblMainDescription;
        protected Label lblLogo;
        protected Label lblMainTitle;
        protected Button _btnMainBack;
        protected Panel panel1;
        protected Button _btnGo;
        protected Button _btnCancel;

        /// <summary>
        /// ControlBox is turned off, so the title bar has no close box and the buttons drive page
        /// navigation.
        /// </summary>
        private void InitializeComponent() {
            this.btnMainCanc = new Button();
            this.btnMainNext = new Button();
            this.lblMainDescription = new Label();
            this.lblLogo = new Label();
            this.lblMainTitle = new Label();
            this._btnMainBack = new Button();
            this.panel1 = new Panel();
            this._btnGo = new Button();
            this._btnCancel = new Button();
            this.SuspendLayout();
            // 
            // btnMainCanc
            // 
            this.btnMainCanc.Location = new System.Drawing.Point(0, 0);
            this.btnMainCanc.Name = "btnMainCanc";
            this.btnMainCanc.Size = new System.Drawing.Size(75, 23);
            this.btnMainCanc.TabIndex = 9;
            // 
            // btnMainNext
            // 
            this.btnMainNext.Location = new System.Drawing.Point(0, 0);
            this.btnMainNext.Name = "btnMainNext";
            this.btnMainNext.Size = new System.Drawing.Size(75, 23);
            this.btnMainNext.TabIndex = 8;
            // 
            // lblMainDescription
            // 
            this.lblMainDescription.BackColor = SystemColors.ControlLightLight;
            this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
            this.lblMainDescription.Name = "lblMainDescription";
            this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
            this.lblMainDescription.TabIndex = 3;
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Contoso Automation S.p.A 2003..2008\r\n  All rights re" +
                "served";
            // 
            // lblLogo
            // 
            this.lblLogo.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblLogo.Location = new System.Drawing.Point(0, 62);
            this.lblLogo.Name = "lblLogo";
            this.lblLogo.Size = new System.Drawing.Size(235, 260);
            this.lblLogo.TabIndex = 4;
            // 
            // lblMainTitle
            // 
            this.lblMainTitle.AutoSize = true;
            this.lblMainTitle.BackColor = SystemColors.ControlLightLight;
            this.lblMainTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblMainTitle.Location = new System.Drawing.Point(-1, 9);
            this.lblMainTitle.Name = "lblMainTitle";
            this.lblMainTitle.Size = new System.Drawing.Size(148, 13);
            this.lblMainTitle.TabIndex = 5;
            this.lblMainTitle.Text = "  FXVMA - Box Flow Test";
            // 
            // _btnMainBack
            // 
            this._btnMainBack.Enabled = false;
            this._btnMainBack.Location = new System.Drawing.Point(235, 331);
            this._btnMainBack.Name = "_btnMainBack";
            this._btnMainBack.Size = new System.Drawing.Size(75, 23);
            this._btnMainBack.TabIndex = 6;
            this._btnMainBack.Text = "< Back";
            this._btnMainBack.UseVisualStyleBackColor = true;
            this._btnMainBack.Click += new EventHandler(this._btnMainBack_Click);
            // 
            // panel1
            // 
            this.panel1.BorderStyle = BorderStyle.FixedSingle;
            this.panel1.Location = new System.Drawing.Point(0, 62);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(490, 259);
            this.panel1.TabIndex = 7;
            // 
            // _btnGo
            // 
            this._btnGo.Enabled = false;
            this._btnGo.Location = new System.Drawing.Point(316, 331);
            this._btnGo.Name = "_btnGo";
            this._btnGo.Size = new System.Drawing.Size(75, 23);
            this._btnGo.TabIndex = 6;
            this._btnGo.Text = "Next >";
            this._btnGo.UseVisualStyleBackColor = true;
            this._btnGo.Click += new EventHandler(this._btnGo_Click);
            // 
            // _btnCancel
            // 
            this._btnCancel.Enabled = false;
            this._btnCancel.Location = new System.Drawing.Point(397, 331);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 6;
            this._btnCancel.Text = "Cancel";
            this._btnCancel.UseVisualStyleBackColor = true;
            this._btnCancel.Click += new EventHandler(this._btnCancel_Click);
            // 
            // FormTemplate
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackgroundImageLayout = ImageLayout.Center;
            this.ClientSize = new System.Drawing.Size(490, 366);
            this.ControlBox = false;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this._btnCancel);
            this.Controls.Add(this._btnGo);
            this.Controls.Add(this._btnMainBack);
            this.Controls.Add(this.lblMainTitle);
            this.Controls.Add(this.lblLogo);
            this.Controls.Add(this.lblMainDescription);
            this.Controls.Add(this.btnMainNext);
            this.Controls.Add(this.btnMainCanc);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Name = "FormTemplate";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "FXVMA Plugin";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
