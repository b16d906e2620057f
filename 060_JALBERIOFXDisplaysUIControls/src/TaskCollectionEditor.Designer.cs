namespace JALBERIO.FX.Displays.UI.Controls
{
    partial class TaskCollectionEditor
    {
        private void InitializeComponent()
        {
            this.lstTasks = new System.Windows.Forms.ListBox();
            this.cboTask = new System.Windows.Forms.ComboBox();
            this.cboTime = new System.Windows.Forms.ComboBox();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.SuspendLayout();
            this.lstTasks.Location = new System.Drawing.Point(3, 3);
            this.lstTasks.Size = new System.Drawing.Size(180, 80);
            this.lstTasks.SelectedIndexChanged += new System.EventHandler(this.lstTasks_SelectedIndexChanged);
            this.cboTask.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTask.Location = new System.Drawing.Point(3, 88);
            this.cboTask.Size = new System.Drawing.Size(120, 21);
            this.cboTask.SelectedIndexChanged += new System.EventHandler(this.cboTask_SelectedIndexChanged);
            this.cboTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTime.Location = new System.Drawing.Point(128, 88);
            this.cboTime.Size = new System.Drawing.Size(55, 21);
            this.cboTime.SelectedIndexChanged += new System.EventHandler(this.cboTime_SelectedIndexChanged);
            this.btnAdd.Location = new System.Drawing.Point(188, 3);
            this.btnAdd.Size = new System.Drawing.Size(60, 23);
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            this.btnRemove.Location = new System.Drawing.Point(188, 30);
            this.btnRemove.Size = new System.Drawing.Size(60, 23);
            this.btnRemove.Text = "Remove";
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            this.Controls.Add(this.lstTasks);
            this.Controls.Add(this.cboTask);
            this.Controls.Add(this.cboTime);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnRemove);
            this.Name = "TaskCollectionEditor";
            this.Size = new System.Drawing.Size(252, 114);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.ListBox lstTasks;
        private System.Windows.Forms.ComboBox cboTask;
        private System.Windows.Forms.ComboBox cboTime;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnRemove;
    }
}
