namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class TextPointEditor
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtPointText = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
            this.label1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(198, 102);
            this.btnOk.TabIndex = 2;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(279, 102);
            this.btnCancel.TabIndex = 3;
            // 
            // txtPointText
            // 
            this.txtPointText.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.txtPointText.CharactersController = null;
            this.txtPointText.EditingControlDataGridView = null;
            this.txtPointText.EditingControlFormattedValue = "";
            this.txtPointText.EditingControlRowIndex = 0;
            this.txtPointText.EditingControlValueChanged = false;
            this.errProvider.SetIconPadding(this.txtPointText, 5);
            this.txtPointText.Location = new System.Drawing.Point(12, 45);
            this.txtPointText.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtPointText.Name = "txtPointText";
            this.txtPointText.ShowError = true;
            this.txtPointText.Size = new System.Drawing.Size(321, 21);
            this.txtPointText.TabIndex = 1;
            this.txtPointText.TextChanged += new System.EventHandler(this.txtPointText_TextChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(9, 27);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(83, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "&Enter point text";
            // 
            // TextPointEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(366, 134);
            this.Controls.Add(this.txtPointText);
            this.Controls.Add(this.label1);
            this.Name = "TextPointEditor";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Controls.SetChildIndex(this.btnOk, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.txtPointText, 0);
            ((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private DisplayTextbox txtPointText;
        private System.Windows.Forms.Label label1;
    }
}
