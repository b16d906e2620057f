/*
 * Modal dialog that hosts a scheduler user control for an item. SchedulerBuilder supplies the
 * control, loadUC swaps it into the form and sizes the form around it, and OK asks the control for
 * its new value and writes it to the item. Setting Value rebuilds an item from the value's type
 * through ItemBuilder and reloads the control. For two specific type numbers, HasBypass switches
 * the control's status choices between two and three. Every handler uses _scheduler, which the
 * constructor fills through loadUC.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.FX.UI.Schedulers;

namespace JALBERIO.Common.Types.UI
{
	public class frmSchedulerEditor: System.Windows.Forms.Form, IFormScheduler, IFormEditor 
	{
        private IItem _item;
        private IType _type;
        private IValue _value;
        private bool _hasBypass;

		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblVarName;

        private IScheduler _scheduler = null;
		private System.ComponentModel.Container components = null;

		internal frmSchedulerEditor(IItem item)
		{
			InitializeComponent();

            _item = item;
            _type = item.Type;
            
			// loadUC replaces the form caption with the scheduler's title.
			loadUC(_item);
            if (item.Name != null && item.Name != "") this.lblVarName.Text = item.Name;
		}

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSchedulerEditor));
			this.btnApply = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblVarName = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// btnApply
			// 
			this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnApply.Location = new System.Drawing.Point(411, 404);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 0;
            this.btnApply.Text = "&OK";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(491, 404);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblVarName
			// 
			this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.lblVarName.Location = new System.Drawing.Point(1, 0);
			this.lblVarName.Name = "lblVarName";
			this.lblVarName.Size = new System.Drawing.Size(184, 16);
			this.lblVarName.TabIndex = 23;
			this.lblVarName.Text = "Value";
			// 
			// frmSchedulerEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(568, 430);
			this.Controls.Add(this.lblVarName);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnApply);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximumSize = new System.Drawing.Size(574, 454);
			this.Name = "frmSchedulerEditor";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Scheduler Editor";
			this.SizeChanged += new System.EventHandler(this.frmSchedulerEditor_SizeChanged);
			this.ResumeLayout(false);
		}
		#endregion

        private void loadUC(IItem item)
        {
            if (_scheduler != null)
            {
                // The previous scheduler is removed first so two controls never sit on the form at
                // once.
                this.Controls.Remove((UserControl)_scheduler);
                _scheduler = null;
            }            
            _scheduler = SchedulerBuilder.GetScheduler(item);

            // The form adopts the scheduler's preferred size before the control is sized from it.
            Size = _scheduler.DefaultContainerSize;

            this.Text = _scheduler.Title;
            UserControl uc = (UserControl)_scheduler;
            uc.Location = new System.Drawing.Point(5, 20);
            uc.Name = item.Name;

            int width = Size.Width - 15;
            int height = Size.Height - 80;
            // The control gets 15 pixels less width and 80 less height than the form, leaving room
            // for the name label above and the buttons below. A 574×454 form gives a 559×374
            // control.
            uc.Size = new System.Drawing.Size(width, height);
            if (_scheduler is OccupancyScheduler)
            {
                // For an OccupancyScheduler the form height becomes the control height plus 100,
                // e.g. 374 + 100 = 474.
                Size = new System.Drawing.Size(Size.Width, uc.Size.Height + 100);
            }

            // Anchored on all sides so the control grows and shrinks with the form.
            uc.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            uc.TabIndex = 1;

            this.Controls.Add(uc);
            this.Refresh();
        }

        private void frmSchedulerEditor_SizeChanged(object sender, EventArgs e)
        {
            int width = Size.Width - 15;
            int height = Size.Height - 80;
        }
		
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		
			Close();
		}

		private void btnApply_Click(object sender, System.EventArgs e)
		{
            IValue value = null;

            try
            {
                // A null NewValue leaves the dialog open with no message. An exception from
                // NewValue or from the item's setter is shown in a message box, and the dialog
                // also stays open.
                value = _scheduler.NewValue;
                if (value != null)
                {
                    // DialogResult is set before Close so callers see OK.
                    DialogResult = DialogResult.OK;
                    _item.Value = value;
                    Close();
                }
            }
            catch (Exception err)
            {
                MessageBox.Show(err.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
		}

        // IFormScheduler and IFormEditor interfaces members
        public IValue Value
        {
            get 
            {
                // Read from the item, so after OK this returns the value applied by
                // btnApply_Click.
                return _item.Value;
            }

            set
            {
                IValue val = value;
                // A fresh item is built from the value's type name and type, and the scheduler
                // control is rebuilt for it.
                IItem item = JALBERIO.Common.Items.ItemBuilder.Build(val.Type.Name, val.Type);
                item.Value = val;
                _item = item;
                _value = item.Value;
                _type = item.Type;
             
                this.loadUC(item);
            }
        }

        public void ShowEditor()
        {
            ShowDialog();
        }

        public MeasureSystem UnitsSystem
        {
            set { }
        }

        public bool HasBypass
        {
            get
            {
                return this._hasBypass;
            }

            set
            {    
                // Only these two NumericID values react. For any other type the set is ignored and
                // HasBypass keeps its earlier value.
                if (_type.NumericID == 40050 || _type.NumericID == 40051)
                {
                    this._hasBypass = value;
                    
                    if(_hasBypass)
                    {
                        // Labels and values pair by position: Occupied to 0, Standby to 3, ByPass
                        // to 2.
                        _scheduler.StatusLabel = new string[]{"Occupied",  "Standby", "ByPass"};
                        _scheduler.StatusValue = new int[]{0, 3, 2};
                    }
                    else
                    {
                        _scheduler.StatusLabel = new string[]{"Occupied",  "Standby"};
                        _scheduler.StatusValue = new int[]{0, 3};
                    }
                }
            }
        }

        
        #region IFormEditor Members


        DialogResult IFormEditor.DialogResult
        {
            get 
            {
                return this.DialogResult;
            }
        }

        #endregion
    }
}
