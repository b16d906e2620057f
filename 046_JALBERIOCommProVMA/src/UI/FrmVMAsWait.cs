/*
 * Wait dialog that, when loaded, asks the wizard manager to read either the parameter table or the
 * last test result, chosen by the read type, and closes itself when the manager raises the
 * matching completion event. Load subscribes and FormClosed unsubscribes by branching on the same
 * read type, so ReadType must be set before the form is shown and left unchanged while it is open.
 * The last-result error event sets ReadProblem, shows a localized message box and then closes.
 * Callers read ReadProblem after the form has closed.
 */
using System;
using System.Windows.Forms;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.CommPro.VMA.Properties;

namespace JALBERIO.CommPro.VMA.UI
{
  public class FrmVMAsWait : Form
  {
    private IFxVMAWizardManager _wizardManager;
    protected PageResult _wizardPageResult;
    private eReadType _readType;
    private bool _readProblem;
    private System.ComponentModel.IContainer components;

    protected Button btnMainCanc;
    protected Button btnMainNext;
    protected Label lblMainDescription;
    protected Label lblLogo;
    protected Label lblMainTitle;
    protected Panel panel1;

    private Label _lblWaitText;
    private PictureBox _pctBoxA;

    private JALBERIO.UI.UserControls.DoubleBufferProgressBar osProgress;
    private PictureBox _pctBoxB;

    public FrmVMAsWait()
    {
      InitializeComponent();
      _readType = eReadType.eParameters;
    }

    public FrmVMAsWait(IFxVMAWizardManager p)
    {
      InitializeComponent();

      _readType = eReadType.eParameters;

      _wizardManager = p;
      // Starts as cancel, and no code in this class changes it afterwards.
      _wizardPageResult = PageResult.eCancel;
    }

    /// <summary>
    /// Write-only, and only read by the Load and FormClosed handlers to pick which manager events
    /// to use.
    /// </summary>
    public eReadType ReadType
    {
      set{ _readType = value;}
    }

    public bool ReadProblem
    {
      get{return _readProblem;}
    }

    public PageResult WizardPageResult
    {
      get {return _wizardPageResult;}
    }

    public void ReadTableEventHandler( object sender, EventArgs e)
    {
      // A completed table read counts as success, so any earlier problem flag is cleared before
      // closing.
      _readProblem = false;
      Close();
    }

    public void SetWaitText( string text)
    {
      _lblWaitText.Text = text;
    }

    private void _frmVMAsWait_Load( object sender, EventArgs e)
    {
      _readProblem = false;

      // Only the parameter-table path starts the progress animation; the last-result path leaves
      // it idle.
      if (_readType == eReadType.eParameters)
      {
        // Subscribing before the read starts means a completion raised during the call still
        // reaches the handler.
        _wizardManager.ReadTableEvent += new EventHandler<EventArgs>( ReadTableEventHandler);
        _startProgress();
        _wizardManager.ReadTable();
      }
      else if (_readType == eReadType.eLastResult)
      {
        _wizardManager.ReadLastResultEvent += new EventHandler<EventArgs>( _wizardManager_ReadLastResultEvent);
        _wizardManager.ReadLastResultEventError += new EventHandler<EventArgs>( _wizardManager_ReadLastResultEventError);
        _wizardManager.ReadLastTestResult();
      }
      
    }

    void _wizardManager_ReadLastResultEventError( object sender, EventArgs e)
    {
      string MyString;
      string MyTitle;

      _readProblem = true;

      MyString = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FRM_WAIT_MESS_PROBLEM_TEST_RESULT.ToString());
      MyTitle = FxVMAUtils.GetConstFromResx(eFxVMALocalization.FRM_WAIT_MESS_PROBLEM_TEST_RESULT_TITLE.ToString());

      MessageBox.Show(MyString, MyTitle);
      Close();
    }

    void _wizardManager_ReadLastResultEvent( object sender, EventArgs e)
    {
      _readProblem = false;
      Close();
    }

    private void _frmVMAsWait_FormClosed( object sender, FormClosedEventArgs e)
    {
      if (_readType == eReadType.eParameters)
      {
        // Removing a freshly created delegate still detaches the handler, because delegates
        // compare equal by target and method.
        _wizardManager.ReadTableEvent -= new EventHandler<EventArgs>( ReadTableEventHandler);
      }
      else if (_readType == eReadType.eLastResult)
      {
        _wizardManager.ReadLastResultEvent -= new EventHandler<EventArgs>( _wizardManager_ReadLastResultEvent);
        _wizardManager.ReadLastResultEventError -= new EventHandler<EventArgs>( _wizardManager_ReadLastResultEventError);
      }

    }

    private void _startProgress()
    {
      osProgress.Invalidate();

      osProgress.Focus();
      osProgress.Show();
      // Pumps pending messages so the progress bar can paint before the read is started from Load.
      Application.DoEvents();
    }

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

    /// <summary>
    /// Besides building the layout, this wires the Load and FormClosed handlers that drive the
    /// read.
    /// </summary>
    private void InitializeComponent()
    {
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( FrmVMAsWait));
      this.btnMainCanc = new System.Windows.Forms.Button();
      this.btnMainNext = new System.Windows.Forms.Button();
      this.lblMainDescription = new System.Windows.Forms.Label();
      this.lblLogo = new System.Windows.Forms.Label();
      this.lblMainTitle = new System.Windows.Forms.Label();
      this.panel1 = new System.Windows.Forms.Panel();
      this._pctBoxB = new System.Windows.Forms.PictureBox();
      this.osProgress = new JALBERIO.UI.UserControls.DoubleBufferProgressBar();
      this._lblWaitText = new System.Windows.Forms.Label();
      this._pctBoxA = new System.Windows.Forms.PictureBox();
      this.panel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this._pctBoxB)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this._pctBoxA)).BeginInit();
      this.SuspendLayout();
      // 
      // btnMainCanc
      // 
      this.btnMainCanc.Location = new System.Drawing.Point(0, 0);
      this.btnMainCanc.Name = "btnMainCanc";
      this.btnMainCanc.Size = new System.Drawing.Size(75, 23);
      this.btnMainCanc.TabIndex = 0;
      this.btnMainCanc.TabStop = false;
      // 
      // btnMainNext
      // 
      this.btnMainNext.Location = new System.Drawing.Point(0, 0);
      this.btnMainNext.Name = "btnMainNext";
      this.btnMainNext.Size = new System.Drawing.Size(75, 23);
      this.btnMainNext.TabIndex = 0;
      this.btnMainNext.TabStop = false;
      // 
      // lblMainDescription
      // 
      this.lblMainDescription.BackColor = System.Drawing.SystemColors.ControlLightLight;
      this.lblMainDescription.Location = new System.Drawing.Point(0, 1);
      this.lblMainDescription.Name = "lblMainDescription";
      this.lblMainDescription.Size = new System.Drawing.Size(490, 60);
      this.lblMainDescription.TabIndex = 3;
      this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Example Controls Ltd 2003..2008\r\n  All rights reser" +
          "ved";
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
      // panel1
      // 
      this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.panel1.Controls.Add(this._pctBoxB);
      this.panel1.Controls.Add(this.osProgress);
      this.panel1.Controls.Add(this._lblWaitText);
      this.panel1.Controls.Add(this._pctBoxA);
      this.panel1.Location = new System.Drawing.Point(0, 62);
      this.panel1.Name = "panel1";
      this.panel1.Size = new System.Drawing.Size(490, 130);
      this.panel1.TabIndex = 7;
      // 
      // _pctBoxB
      // 
      this._pctBoxB.Image = ((System.Drawing.Image)(resources.GetObject("_pctBoxB.Image")));
      this._pctBoxB.Location = new System.Drawing.Point(435, 10);
      this._pctBoxB.Name = "_pctBoxB";
      this._pctBoxB.Size = new System.Drawing.Size(47, 51);
      this._pctBoxB.TabIndex = 4;
      this._pctBoxB.TabStop = false;
      // 
      // osProgress
      // 
      this.osProgress.AutoProgress = true;
      this.osProgress.AutoProgressSpeed = 180;
      this.osProgress.ForeColor = System.Drawing.Color.Transparent;
      this.osProgress.Location = new System.Drawing.Point(76, 26);
      this.osProgress.Name = "osProgress";
      this.osProgress.NormalImage = global::JALBERIO.CommPro.VMA.Properties.Resources.Blue_Gray;
      this.osProgress.PointImage = global::JALBERIO.CommPro.VMA.Properties.Resources.Blue_Ball;
      this.osProgress.Position = 1;
      this.osProgress.ProgressStyle = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressStyleConstants.Continuous;
      this.osProgress.ProgressType = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressTypeConstants.Graphic;
      this.osProgress.Size = new System.Drawing.Size(353, 18);
      this.osProgress.TabIndex = 0;
      // 
      // _lblWaitText
      // 
      this._lblWaitText.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this._lblWaitText.Location = new System.Drawing.Point(7, 85);
      this._lblWaitText.Name = "_lblWaitText";
      this._lblWaitText.Size = new System.Drawing.Size(475, 17);
      this._lblWaitText.TabIndex = 2;
      this._lblWaitText.Text = "Wait. Scan in progress";
      this._lblWaitText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // 
      // _pctBoxA
      // 
      this._pctBoxA.Image = global::JALBERIO.CommPro.VMA.Properties.Resources.computer;
      this._pctBoxA.InitialImage = global::JALBERIO.CommPro.VMA.Properties.Resources.computer;
      this._pctBoxA.Location = new System.Drawing.Point(7, 3);
      this._pctBoxA.Name = "_pctBoxA";
      this._pctBoxA.Size = new System.Drawing.Size(63, 64);
      this._pctBoxA.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
      this._pctBoxA.TabIndex = 0;
      this._pctBoxA.TabStop = false;
      // 
      // FrmVMAsWait
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
      this.ClientSize = new System.Drawing.Size(490, 191);
      this.ControlBox = false;
      this.Controls.Add(this.panel1);
      this.Controls.Add(this.lblMainTitle);
      this.Controls.Add(this.lblLogo);
      this.Controls.Add(this.lblMainDescription);
      this.Controls.Add(this.btnMainNext);
      this.Controls.Add(this.btnMainCanc);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
      this.Name = "FrmVMAsWait";
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
      this.Text = "FXVMA Plugin";
      this.Load += new System.EventHandler(this._frmVMAsWait_Load);
      this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this._frmVMAsWait_FormClosed);
      this.panel1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this._pctBoxB)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this._pctBoxA)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

    }
  }
}
