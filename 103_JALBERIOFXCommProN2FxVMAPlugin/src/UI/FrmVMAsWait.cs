/*
 * Shows a wait window that, when it loads, asks the wizard manager to read either the parameter
 * table or the last test result, then closes itself when the manager raises the matching
 * completion or error event. The caller sets ReadType before the form loads. The Load handler
 * subscribes to the manager events for that read kind and starts the request, and the FormClosed
 * handler removes the same handlers. Afterward the caller reads ReadProblem and WizardPageResult.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Resources;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.UI
{
	public class FrmVMAsWait : System.Windows.Forms.Form
	{
		#region campi e proprieta'


		/// <summary>
		/// gestore del wizard che deve richiamare lo schermo
		/// </summary>
		private FxVMAWizardManager		_wizardManager				= null;

		/// <summary>
		/// result dello schermo
		/// </summary>
		protected PageResult			_wizardPageResult;

		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Load reads this once to choose which events to subscribe, and FormClosed switches on it
		/// again to unsubscribe. If it changed between the two, the wrong events would be detached
		/// and the original handlers would stay attached to the manager.
		/// </summary>
		private eReadType	_readType	= eReadType.eParameters;

		protected System.Windows.Forms.Button btnMainCanc;
		protected System.Windows.Forms.Button btnMainNext;
		protected System.Windows.Forms.Label lblMainDescription;
		protected System.Windows.Forms.Label lblLogo;
		protected System.Windows.Forms.Label lblMainTitle;
		protected System.Windows.Forms.Panel panel1;

		/// <summary>
		/// false se non ci sono state problematiche
		/// </summary>
		private bool	_readProblem = false;
		private ResourceManager				_rsm;
		private System.Windows.Forms.Label	_lblWaitText;
		private System.Windows.Forms.PictureBox _pctBoxA;
		private JALBERIO.UI.UserControls.DoubleBufferProgressBar osProgress;

		private System.Windows.Forms.PictureBox _pctBoxB;

		/// <summary>
		/// Accesso alla classe del wizard
		/// </summary>
		protected FxVMAWizardManager IN2ClientPlugin
		{
			get{return (FxVMAWizardManager)_wizardManager;}
		}

		/// <summary>
		/// complila le proprietà
		/// </summary>
		public eReadType ReadType
		{
			set{_readType = value;}
		}

		/// <summary>
		/// in caso di problematiche lettura tabella
		/// </summary>
		public bool ReadProblem
		{
			get{return _readProblem;}
		}

		/// <summary>
		/// restituisce il risultato della page
		/// </summary>
		public PageResult WizardPageResult
		{
			get{return _wizardPageResult;}
		}
		#endregion camp e e proprietà




		#region contruttori


		/// <summary>
		/// costrittore di default
		/// </summary>
		public FrmVMAsWait()
		{
			// Load calls into _wizardManager on both branches, and this constructor leaves it and
			// _rsm null. Only the two-argument constructor produces a form that can actually be
			// shown.
			InitializeComponent();
			_readType		= eReadType.eParameters;	// di default
        }

		/// <summary>
		/// costruttore con inizializzazione variabli interne
		/// </summary>
		/// <param name="p"></param>
		public FrmVMAsWait(FxVMAWizardManager p, System.Resources.ResourceManager rsm)
		{
			InitializeComponent();
			_readType		= eReadType.eParameters;	// di default
			_wizardManager	= (FxVMAWizardManager)p;
			// Nothing in this class assigns the result again, so unless a subclass changes it,
			// WizardPageResult reports eCancel.
			_wizardPageResult = PageResult.eCancel;
			_rsm			= rsm;
		}

		#endregion contruttori



		#region gestione eventi schermo


		/// <summary>
		/// metodo richiamato all'arrivo della risposta
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		public void ReadTableEventHandler(object sender, System.EventArgs e)
		{
			// Completion callback for ReadTable. It is public so it can be attached from Load and
			// removed again in FormClosed.
			_readProblem = false;
			// Closing raises FormClosed, which detaches this handler from the manager.
			this.Close();	// chiudo schermo

		}	

		/// <summary>
		/// Imposta il testo di attesa della scansione del dispositivo
		/// </summary>
		/// <param name="text"></param>
		public void SetWaitText(string text)
		{
			// Replaces the designer default "Wait. Scan in progress" shown under the progress bar.
			_lblWaitText.Text = text;
		}

		/// <summary>
		/// window load
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void _frmVMAsWait_Load(object sender, System.EventArgs e)
		{
			// la dico che non ci sono problemi
			_readProblem = false;

			// cosa desidero leggere ?
			switch (_readType)
			{
				case eReadType.eParameters:
					// The handler is attached before ReadTable is called, so the form still closes
					// if the manager raises the event before ReadTable returns.
					_wizardManager.ReadTableEvent += new System.EventHandler<System.EventArgs>(ReadTableEventHandler);
					_wizardManager.ReadTable();		// invio al comunicatore	
					break;
				case eReadType.eLastResult:
					// Both the success and the error event are attached, so the window closes
					// whichever way the read ends.
					_wizardManager.ReadLastResultEvent		+= new EventHandler<EventArgs>(_wizardManager_ReadLastResultEvent);
					_wizardManager.ReadLastResultEventError	+= new EventHandler<EventArgs>(_wizardManager_ReadLastResultEventError);
					_wizardManager.ReadLastTestResult();
					break;
			}
		}

		/// <summary>
		/// Errore nella lettura dell'ultimo risultato del test
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void _wizardManager_ReadLastResultEventError(object sender, EventArgs e)
		{
			string	_msg		= String.Empty;
			string	_title		= String.Empty;

			// The flag is set before the message box, so the caller sees true after the window
			// closes.
			_readProblem		= true;
			// Message and title come from resources through FxVMAUtils, using _rsm and this form
			// as the lookup context.
			_msg	= JALBERIO.FXCommProN2.FxVMAPlugin.FxVMAUtils.GetFormConstFromResx(_rsm, this, "_MESSPROBLEMTESTRESULT");
			_title	= JALBERIO.FXCommProN2.FxVMAPlugin.FxVMAUtils.GetFormConstFromResx(_rsm, this, "_MESSPROBLEMTESTRESULT_TITLE");
			// The message is shown while the wait window is still open, and the window closes only
			// after the user dismisses it.
			System.Windows.Forms.MessageBox.Show(_msg, _title);
            this.Close();	// chiudo schermo
        }

		/// <summary>
		/// Evento get dell'ultimo risultato del test
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void _wizardManager_ReadLastResultEvent(object sender, EventArgs e)
		{
			_readProblem = false;
			this.Close();	// chiudo schermo
		}

		/// <summary>
		/// scollego eventi lettura
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void _frmVMAsWait_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
		{
			// cosa desidero leggere ?
			switch (_readType)
			{
				case eReadType.eParameters:
					// Delegate equality compares target and method, so this new delegate instance
					// removes the one added in Load.
					_wizardManager.ReadTableEvent -= new System.EventHandler<System.EventArgs>(ReadTableEventHandler);
					break;
				case eReadType.eLastResult:
					_wizardManager.ReadLastResultEvent			-= new EventHandler<EventArgs>(_wizardManager_ReadLastResultEvent);
					_wizardManager.ReadLastResultEventError		-= new EventHandler<EventArgs>(_wizardManager_ReadLastResultEventError);
					break;
			}
		}
		#endregion gestione eventi schermo	




        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Pulire le risorse in uso.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Disposes designer-owned components only on an explicit dispose, not when called from
            // a finalizer.
            if (disposing && ( components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmVMAsWait));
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
            this.lblMainDescription.Text = "  \r\n  \r\n  (C) Copyright Sample Automation S.p.A 2003..2008\r\n  All right" +
                "s reserved";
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
            this.osProgress.NormalImage = global::JALBERIO.FxCommProN2.FxVMAPlugin.Properties.Resources.Blue_Gray;
            this.osProgress.PointImage = global::JALBERIO.FxCommProN2.FxVMAPlugin.Properties.Resources.Blue_Ball;
            this.osProgress.Position = 5;
            this.osProgress.ProgressStyle = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressStyleConstants.Continuous;
            this.osProgress.ProgressType = JALBERIO.UI.UserControls.NeverEndProgressBar.OSProgressTypeConstants.Graphic;
            this.osProgress.Size = new System.Drawing.Size(353, 18);
            this.osProgress.TabIndex = 3;
            // 
            // _lblWaitText
            // 
            this._lblWaitText.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._lblWaitText.Location = new System.Drawing.Point(7, 85);
            this._lblWaitText.Name = "_lblWaitText";
            this._lblWaitText.Size = new System.Drawing.Size(475, 17);
            this._lblWaitText.TabIndex = 1;
            this._lblWaitText.Text = "Wait. Scan in progress";
            this._lblWaitText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // _pctBoxA
            // 
            this._pctBoxA.Image = global::JALBERIO.FxCommProN2.FxVMAPlugin.Properties.Resources.computer;
            this._pctBoxA.InitialImage = global::JALBERIO.FxCommProN2.FxVMAPlugin.Properties.Resources.computer;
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
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this._frmVMAsWait_FormClosed);
            this.Load += new System.EventHandler(this._frmVMAsWait_Load);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._pctBoxB)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._pctBoxA)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		#endregion
	}
}
