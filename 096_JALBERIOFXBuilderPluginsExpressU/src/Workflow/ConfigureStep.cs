/*
 * Shows the template's permanent network items as setting and value rows in a two-column list that
 * fills the step. LoadData rebuilds the rows from the context each time it runs, one row per item
 * in the order the profile yields them.
 */
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.FXBuilder.Plugins.Express.Server;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// First step: the template's permanent settings; committing distills the template on them.
    /// </summary>
    public class ConfigureStep : BaseStep
    {
        private ListView lvSettings;

        public ConfigureStep()
        {
            m_Caption = "Configure";
            lvSettings = new ListView();
            lvSettings.Dock = DockStyle.Fill;
            lvSettings.View = View.Details;
            lvSettings.FullRowSelect = true;
            lvSettings.Columns.Add("Setting", 240);
            lvSettings.Columns.Add("Value", 160);
            Controls.Add(lvSettings);
        }

        public override eStepType StepType { get { return eStepType.Configure; } }

        public override void LoadData(ExpressContext data)
        {
            // Clearing first keeps repeated loads, such as coming back to this step, from adding
            // the rows a second time.
            lvSettings.Items.Clear();
            foreach (INetworkItem item in data.ApplicationTemplate.NetworkProfile.PermanentItems)
            {
                // A null value shows as an empty cell instead of throwing on ToString.
                lvSettings.Items.Add(new ListViewItem(new string[] { item.Name, item.Value == null ? "" : item.Value.ToString() }));
            }
        }
    }
}
