/*
 * Shows details of a controller or an object in a property grid. Each setter wraps the given info
 * in a new details object and replaces the grid's selection; a null controller or ClearDetails
 * empties the grid.
 */
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Tool window showing the selected controller or object in a read-only property grid.
    /// </summary>
    internal class FrmDetails : Form
    {
        private PropertyGrid _propertyGrid;

        public FrmDetails()
        {
            InitializeComponent();
        }

        public void SetDeviceInfo(IP2PControllerInfo controllerInfo)
        {
            _propertyGrid.SelectedObject = (controllerInfo != null) ? new ControllerInfoDetails(controllerInfo) : null;
        }

        public void SetObjectInfo(SelectedObjectEventArgs selectedObjectEventArgs)
        {
            _propertyGrid.SelectedObject = new ObjectInfoDetails(selectedObjectEventArgs.ObjectInfo);
            // Opens every nested row of the new object, so its collections show without extra
            // clicks.
            _propertyGrid.ExpandAllGridItems();
        }

        public void ClearDetails()
        {
            _propertyGrid.SelectedObject = null;
        }

        private void InitializeComponent()
        {
            this._propertyGrid = new System.Windows.Forms.PropertyGrid();
            this.SuspendLayout();
            // 
            // _propertyGrid
            // 
            this._propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this._propertyGrid.HelpVisible = true;
            this._propertyGrid.Name = "_propertyGrid";
            this._propertyGrid.ToolbarVisible = false;
            this._propertyGrid.TabIndex = 0;
            // 
            // FrmDetails
            // 
            this.ClientSize = new System.Drawing.Size(300, 420);
            this.Controls.Add(this._propertyGrid);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "FrmDetails";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Details";
            this.ResumeLayout(false);
        }
    }
}
