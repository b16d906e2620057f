/*
 * Lists the approved controller and I/O module couples, one row each with the device name and
 * module count, and keeps the couple object in the row's Tag. Only one row can be selected. Next
 * is allowed just when exactly one row is selected, and every selection change calls
 * OnForceValidation. LoadData preselects the couple equal to the context's default target device.
 * On commit, the selected couple, or null if there is none, goes into a
 * CfmTargetDeviceStepEventArgs.
 */
using System.Windows.Forms;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Plugins.Express.Server.IOM;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// Choice of the controller (and I/O modules) among the couples the filters approved.
    /// </summary>
    public class TargetDeviceStep : BaseStep
    {
        private ListView lvDevices;

        public TargetDeviceStep()
        {
            m_Caption = "Target device";
            lvDevices = new ListView();
            lvDevices.Dock = DockStyle.Fill;
            lvDevices.View = View.Details;
            lvDevices.FullRowSelect = true;
            lvDevices.MultiSelect = false;
            // Keeps the chosen row highlighted after the list loses focus.
            lvDevices.HideSelection = false;
            lvDevices.Columns.Add("Device", 200);
            lvDevices.Columns.Add("I/O modules", 100);
            lvDevices.SelectedIndexChanged += delegate { OnForceValidation(this, System.EventArgs.Empty); };
            Controls.Add(lvDevices);
        }

        public override eStepType StepType { get { return eStepType.TragetDevice; } }

        public override bool IsNextEnabled
        {
            get { return lvDevices.SelectedItems.Count == 1; }
        }

        public override void LoadData(ExpressContext data)
        {
            lvDevices.Items.Clear();
            // If the default is null or not among the approved couples, no row is preselected and
            // Next stays disabled until the user picks one.
            DeviceIOMCouple defaultCouple = data.GetDefaultTargetDevice();
            foreach (DeviceIOMCouple couple in data.Approved_IOM_Device_Couples)
            {
                ListViewItem item = new ListViewItem(new string[] { couple.FxDevice.Name, couple.NumberOfIOM.ToString() });
                // The Tag lets the commit read back the couple directly, without matching by index
                // or name.
                item.Tag = couple;
                lvDevices.Items.Add(item);
                if (couple == defaultCouple) item.Selected = true;
            }
        }

        protected override CfmEventArgs DoCreateCommitEventArgs()
        {
            // Selecting nothing yields null rather than an exception from indexing an empty
            // collection.
            DeviceIOMCouple selected = lvDevices.SelectedItems.Count == 1 ? (DeviceIOMCouple)lvDevices.SelectedItems[0].Tag : null;
            return new CfmTargetDeviceStepEventArgs(selected);
        }
    }
}
