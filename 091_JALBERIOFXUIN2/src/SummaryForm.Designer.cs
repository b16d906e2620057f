namespace JALBERIO.FX.UI.N2 {
  partial class SummaryForm {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing) {
      if (disposing && (components != null)) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent() {
      this.listView = new System.Windows.Forms.ListView();
      this.btnOK = new System.Windows.Forms.Button();
      System.Windows.Forms.ColumnHeader hdrRegion = new System.Windows.Forms.ColumnHeader();
      System.Windows.Forms.ColumnHeader colPointsDefine = new System.Windows.Forms.ColumnHeader();
      System.Windows.Forms.ColumnHeader colLimit = new System.Windows.Forms.ColumnHeader();
      this.SuspendLayout();
      // 
      // hdrRegion
      // 
      hdrRegion.Text = "Point Type";
      hdrRegion.Width = 75;
      // 
      // colPointsDefine
      // 
      colPointsDefine.Text = "Points defined";
      colPointsDefine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
      colPointsDefine.Width = 95;
      // 
      // colLimit
      // 
      colLimit.Text = "Limit";
      colLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
      colLimit.Width = 95;
      // 
      // listView
      // 
      this.listView.AutoArrange = false;
      this.listView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.listView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            hdrRegion,
            colPointsDefine,
            colLimit});
      this.listView.FullRowSelect = true;
      this.listView.GridLines = true;
      this.listView.LabelWrap = false;
      this.listView.Location = new System.Drawing.Point(13, 6);
      this.listView.MultiSelect = false;
      this.listView.Name = "listView";
      this.listView.Scrollable = false;
      this.listView.Size = new System.Drawing.Size(267, 118);
      this.listView.TabIndex = 0;
      this.listView.UseCompatibleStateImageBehavior = false;
      this.listView.View = System.Windows.Forms.View.Details;
      // 
      // btnOK
      // 
      this.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnOK.Location = new System.Drawing.Point(205, 128);
      this.btnOK.Name = "btnOK";
      this.btnOK.Size = new System.Drawing.Size(75, 23);
      this.btnOK.TabIndex = 1;
      this.btnOK.Text = "OK";
      this.btnOK.UseVisualStyleBackColor = true;
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      // 
      // SummaryForm
      // 
      this.AcceptButton = this.btnOK;
      this.ClientSize = new System.Drawing.Size(292, 156);
      this.Controls.Add(this.listView);
      this.Controls.Add(this.btnOK);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "SummaryForm";
      this.ShowIcon = false;
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = "Summary N2Profile Form";
      this.Load += new System.EventHandler(this.OnLoad);
      this.ResumeLayout(false);

    }

    #endregion

    private System.Windows.Forms.ListView listView;
    private System.Windows.Forms.Button btnOK;

  }
}
