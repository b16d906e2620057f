/*
 * Base wizard page window: the constructors build the designer layout, then replace the three
 * navigation button captions with text looked up through a resource manager. Clicking Next, Back
 * or Cancel goes to a matching virtual method that closes the form and records a PageResult, which
 * the caller reads from WizardPageResult. Derived pages override those methods and reach the
 * wizard manager and buttons through protected properties.
 */
using System;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.FxVMAPlugin;
using System.Resources;
using System.Xml.XPath;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
	/// <summary>
	/// Summary description for FormTemplate.
	/// </summary>
	public class FormTemplate : Form
	{
		FxVMAWizardManager _wizardManager;
		/// <summary>
		/// Starts as eCancel in the manager constructor, so a page closed without a navigation
		/// click reports a cancel, unless a derived page sets it.
		/// </summary>
		protected PageResult _wizardPageResult;
		private ResourceManager _rsm;

		private System.ComponentModel.IContainer components;
		protected Button btnMainCanc;
		protected Button btnMainNext;
		protected Label lblMainDescription;
		protected Label lblLogo;
		protected Label lblMainTitle;
		protected Button _btnMainBack;
		protected Panel panel1;
		protected Button _btnGo;
		protected Button _btnCancel;

		#region Initialization
		/// <summary>
		/// The dummy constructor is useful only for visual studio
		/// </summary>
		public FormTemplate()
		{
			InitializeComponent();
			_initializeControls();
		}
	
		public FormTemplate(FxVMAWizardManager p)
		{
			// Must run before _initializeControls, which writes Text on the buttons this creates.
			InitializeComponent();

			_wizardManager = p;
			_initializeControls();
			_wizardPageResult = PageResult.eCancel;
		}

		private void _initializeControls()
		{
            _rsm = new ResourceManager(
                "JALBERIO.FXCommProN2.FxVMAPlugin.Resources.Resource", System.Reflection.Assembly.GetExecutingAssembly());

			// These replace the designer captions; the designer also leaves these three buttons
			// disabled, so a derived page has to enable them.
			_btnGo.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_BTNGO");
			_btnMainBack.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_BTNMAINBACK");
			_btnCancel.Text = FxVMAUtils.GetFormConstFromResx(_rsm, this, "_BTNCANCEL");
		}
		#endregion

		#region Manage navigation methods

		/// <summary>
		/// Closes the page and sets the page result to Next. Derived pages can override
		/// this virtual method to handle their own controls before moving on.
		/// </summary>
		public virtual void OnNext()
		{
			// The result is assigned after Close returns, so this is the value the page ends with.
			Close();
			_wizardPageResult = PageResult.eNext;		
		}

		public virtual void OnBack()
		{
			Close();
			_wizardPageResult = PageResult.eBack;
		}

		public virtual void OnCancel()
		{
			Close();
			_wizardPageResult = PageResult.eCancel;
		}

		public PageResult WizardPageResult
		{
			get{return _wizardPageResult;}
		}

		#endregion

		#region Properties

		/// <summary>
		/// Null when the page was built with the parameterless constructor.
		/// </summary>
		protected FxVMAWizardManager IN2ClientPlugin
		{
			get {return _wizardManager;}
		}

		protected Button ButtonBack
		{
			get {return _btnMainBack;}
		}


		protected Button ButtonCancel
		{
			get {return _btnCancel;}
		}
	

		protected Button ButtonNext
		{
			get {return _btnGo;}
		}
		#endregion

		#region Click handlers

		private void _btnGo_Click(object sender, EventArgs e)
		{
			OnNext();
		}

		private void _btnMainBack_Click(object sender, EventArgs e)
		{
			OnBack();
		}

		private void _btnCancel_Click(object sender, EventArgs e)
		{
			OnCancel();
		}

		#endregion

		#region Designer generated code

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
			this.btnMainCanc = new System.Windows.Forms.Button();
			this.btnMainNext = new System.Windows.Forms.Button();
			this.lblMainDescription = new System.Windows.Forms.Label();
			this.lblLogo = new System.Windows.Forms.Label();
			this.lblMainTitle = new System.Windows.Forms.Label();
			this._btnMainBack = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this._btnGo = new System.Windows.Forms.Button();
			this._btnCancel = new System.Windows.Forms.Button();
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
			this.lblMainDescription.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
			this.lblMainDescription.Name = "lblMainDescription";
			this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
			this.lblMainDescription.TabIndex = 3;
			this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Contoso Automation S.p.A 2003..2008\r\n  All rights reserved";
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
			this.lblMainTitle.BackColor = System.Drawing.SystemColors.ControlLightLight;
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
			this._btnMainBack.Click += new System.EventHandler(this._btnMainBack_Click);
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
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
			this._btnGo.Click += new System.EventHandler(this._btnGo_Click);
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
			this._btnCancel.Click += new System.EventHandler(this._btnCancel_Click);
			// 
			// FormTemplate
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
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
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Name = "FormTemplate";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "FXVMA Plugin";
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
