namespace JALBERIO.FX.Displays.UI.Controls
{
	using System.Windows.Forms;

	partial class EventsEditor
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
		private void InitializeComponent() {
			dgvStates     = new EditingDataGridView();
			colStatus     = new DataGridViewTextBoxColumn();
			colDisplayName = new JALBERIO.FX.Displays.UI.Controls.EventsInfoEditor.DataGridViewDisplayTextColumn();
			label1           = new Label();
			eventsInfoEditor = new JALBERIO.FX.Displays.UI.Controls.EventsInfoEditor();
			((System.ComponentModel.ISupportInitialize)(dgvStates)).BeginInit();
			SuspendLayout();
			// 
			// dgvStates
			// 
			dgvStates.AllowUserToAddRows     = false;
			dgvStates.AllowUserToDeleteRows  = false;
			dgvStates.AllowUserToOrderColumns = true;
			dgvStates.AllowUserToResizeColumns = false;
			dgvStates.AllowUserToResizeRows    = false;
			dgvStates.Anchor                 = AnchorStyles.Top | AnchorStyles.Bottom
											   | AnchorStyles.Left
											   | AnchorStyles.Right;
			dgvStates.ColumnHeadersHeightSizeMode =
				DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			dgvStates.Columns.AddRange(new DataGridViewColumn[] {colStatus, colDisplayName});
			dgvStates.Location               = new System.Drawing.Point(8, 303);
			dgvStates.Name                   = "dgvStates";
			dgvStates.RowHeadersVisible      = false;
			dgvStates.Size                   = new System.Drawing.Size(665, 189);
			dgvStates.TabIndex               = 1;
			// 
			// colStatus
			// 
			colStatus.DataPropertyName = "Name";
			colStatus.HeaderText       = "States";
			colStatus.MinimumWidth     = 100;
			colStatus.Name             = "colStatus";
			colStatus.ReadOnly         = true;
			colStatus.Width            = 250;
			// 
			// colDisplayName
			// 
			colDisplayName.AutoSizeMode              = DataGridViewAutoSizeColumnMode.Fill;
			colDisplayName.DataPropertyName          = "DisplayName";
			colDisplayName.HeaderText                = "Displayed Text";
			colDisplayName.Name                      = "colDisplayName";
			// 
			// label1
			// 
			label1.Anchor                    = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			label1.AutoSize                  = true;
			label1.Location                  = new System.Drawing.Point(8, 285);
			label1.Name                      = "label1";
			label1.Size                      = new System.Drawing.Size(39, 13);
			label1.TabIndex                  = 2;
			label1.Text                      = "Details";
			// 
			// eventsInfoEditor
			// 
			eventsInfoEditor.Anchor          = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			eventsInfoEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
															(byte) (0));
			eventsInfoEditor.Location        = new System.Drawing.Point(11, 37);
			eventsInfoEditor.Name            = "eventsInfoEditor";
			eventsInfoEditor.Size            = new System.Drawing.Size(662, 221);
			eventsInfoEditor.TabIndex        = 4;
			eventsInfoEditor.SelectedEventChanged +=
				eventsInfoEditor_SelectedEventChanged;
			// 
			// EventsEditor
			// 
			AutoScaleDimensions              = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode                    = AutoScaleMode.Font;
			Controls.Add(eventsInfoEditor);
			Controls.Add(label1);
			Controls.Add(dgvStates);
			Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
										   ((byte) (0)));
			MinimumSize = new System.Drawing.Size(327, 450);
			Name        = "EventsEditor";
			Padding     = new Padding(5);
			Size        = new System.Drawing.Size(681, 500);
			((System.ComponentModel.ISupportInitialize)(dgvStates)).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}

		#endregion

		EditingDataGridView             dgvStates;
		Label                           label1;
		EventsInfoEditor                eventsInfoEditor;
		DataGridViewTextBoxColumn       colStatus;
		JALBERIO.FX.Displays.UI.Controls.EventsInfoEditor.DataGridViewDisplayTextColumn colDisplayName;

		bool IEditor.Visible {
			get { return Visible; }
			set { Visible = value; }
		}

		bool IEditor.Enabled {
			get { return Enabled; }
			set { Enabled = value; }
		}

	}
}
