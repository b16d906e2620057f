namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class DataSizeEditor
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.upDn = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.upDn)).BeginInit();
            this.SuspendLayout();
            // 
            // upDn
            // 
            this.upDn.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.upDn.Location = new System.Drawing.Point(0, 33);
            this.upDn.Margin = new System.Windows.Forms.Padding(0);
            this.upDn.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.upDn.Name = "upDn";
            this.upDn.Size = new System.Drawing.Size(131, 20);
            this.upDn.TabIndex = 1;
            this.upDn.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.upDn.ValueChanged += new System.EventHandler(this.upDn_ValueChanged);
            // 
            // DataSizeEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.upDn);
            this.DoubleBuffered = true;
            this.MaximumSize = new System.Drawing.Size(216, 60);
            this.MinimumSize = new System.Drawing.Size(131, 54);
            this.Name = "DataSizeEditor";
            this.Padding = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.Size = new System.Drawing.Size(131, 54);
            ((System.ComponentModel.ISupportInitialize)(this.upDn)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.NumericUpDown upDn;
    }
}
