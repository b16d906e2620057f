/*
 * Small dialog for choosing between the SI and US measure systems. The caller sets UnitOfMeasure,
 * and the Load handler reflects it in the two radio buttons. OK writes the selected button back
 * into the property and sets DialogResult.OK. Cancel sets DialogResult.Cancel and leaves the
 * property at its earlier value, so callers should read it only after OK.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.UI.N2
{
    public class SelectUnitOfMeasure : Form
    {
        public SelectUnitOfMeasure()
        {
            InitializeComponent();
        }

        
        /// <summary>
        /// Defaults to SI when never set; read it after the dialog returns.
        /// </summary>
        public MeasureSystem UnitOfMeasure
        {
            get
            {
                return _system;
            }
            set
            {
                _system = value;
            }
        }
       

        private void OnLoad(object sender, EventArgs e)
        {
            // Any value other than SI selects US, so exactly one of the two buttons starts
            // checked.
            if (_system == MeasureSystem.SI)
            {
                btnSI.Checked = true;
                btnUS.Checked = false;
            }
            else
            {
                btnSI.Checked = false;
                btnUS.Checked = true;
            }
        }

        private void btnConfirm_Click(object sender, EventArgs e)
        {
            // US is chosen whenever SI is unchecked; both buttons sit in the same group box, so
            // only one can be checked at a time.
            _system = btnSI.Checked ? MeasureSystem.SI : MeasureSystem.US;
            DialogResult = DialogResult.OK;
            // Hide rather than Close, so the form instance and its UnitOfMeasure value stay usable
            // afterwards.
            Hide();
        }

       

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Hide();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            btnUS = new RadioButton();
            btnSI = new RadioButton();
            btnConfirm = new Button();
            btnCancel = new Button();

            GroupBox groupBox = new GroupBox();
            groupBox.SuspendLayout();
            SuspendLayout();
            // 
            // groupBox
            // 
            groupBox.Controls.Add(btnUS);
            groupBox.Controls.Add(btnSI);
            groupBox.Location = new System.Drawing.Point(5, 5);
            groupBox.Name = "groupBox";
            groupBox.Size = new System.Drawing.Size(155, 50);
            groupBox.TabIndex = 3;
            groupBox.TabStop = false;
            groupBox.Text = "Uni of measure";
            // 
            // btnUS
            // 
            btnUS.Location = new System.Drawing.Point(80, 20);
            btnUS.Name = "btnUS";
            btnUS.Size = new System.Drawing.Size(50, 20);
            btnUS.TabIndex = 4;
            btnUS.TabStop = true;
            btnUS.Text = "US";
            btnUS.UseVisualStyleBackColor = true;
            // 
            // btnSI
            // 
            btnSI.Location = new System.Drawing.Point(20, 20);
            btnSI.Name = "btnSI";
            btnSI.Size = new System.Drawing.Size(50, 20);
            btnSI.TabIndex = 3;
            btnSI.TabStop = true;
            btnSI.Text = "SI";
            btnSI.UseVisualStyleBackColor = true;
            // 
            // btnConfirm
            // 
            btnConfirm.Location = new System.Drawing.Point(5, 60);
            btnConfirm.Name = "btnConfirm";
            btnConfirm.Size = new System.Drawing.Size(75, 23);
            btnConfirm.TabIndex = 4;
            btnConfirm.Text = "OK";
            btnConfirm.UseVisualStyleBackColor = true;
            btnConfirm.Click += new EventHandler(btnConfirm_Click);
            // 
            // btnCancel
            // 
            btnCancel.Location = new System.Drawing.Point(85, 60);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(75, 23);
            btnCancel.TabIndex = 5;
            btnCancel.Text = "Cancel";
            btnCancel.UseVisualStyleBackColor = true;
            btnCancel.Click += new EventHandler(btnCancel_Click);

            //
            // SelectUnitOfMeasure
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(163, 89);
            ControlBox = false;
            Controls.Add(btnCancel);
            Controls.Add(btnConfirm);
            Controls.Add(groupBox);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "SelectUnitOfMeasure";
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Select Unit of measure";
            Load += new EventHandler(OnLoad);
            groupBox.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private RadioButton btnUS;
        private RadioButton btnSI;
        private Button btnConfirm;
        private Button btnCancel;

        private MeasureSystem _system = MeasureSystem.SI;
        private IContainer components = null;
    }
}
