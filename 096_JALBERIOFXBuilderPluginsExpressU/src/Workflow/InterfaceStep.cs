/*
 * Offers three drop-down lists: local display, remote display and network protocol. pAddCombo
 * stacks them in rows 32 pixels apart, each starting on its first entry. LoadData applies the
 * preset values from the context, and pSelect only changes a list when the preset names one of its
 * entries; otherwise the current choice stays. On commit, the three selected strings go into a
 * CfmInterfaceStepEventArgs.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Network;
using JALBERIO.FXBuilder.Plugins.Express.Server;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
    /// <summary>
    /// Displays and network protocol of the application; committing filters the target devices.
    /// </summary>
    public class InterfaceStep : BaseStep
    {
        /// <summary>
        /// Both display lists share these entries, and "None" is the default because pAddCombo
        /// selects index 0.
        /// </summary>
        private static readonly string[] K_DISPLAYS = { "None", "MUI_V3" };
        /// <summary>
        /// LoadData parses each entry with Enum.Parse, so every string must be an eProtocolProfiles
        /// name or loading throws.
        /// </summary>
        private static readonly string[] K_PROTOCOLS = { "N2Open", "LON", "BACnet" };

        private ComboBox cbLocalDisplay;
        private ComboBox cbRemoteDisplay;
        private ComboBox cbProtocol;

        public InterfaceStep()
        {
            m_Caption = "Interface";
            cbLocalDisplay = pAddCombo("Local display:", 0, K_DISPLAYS);
            cbRemoteDisplay = pAddCombo("Remote display:", 1, K_DISPLAYS);
            cbProtocol = pAddCombo("Network protocol:", 2, K_PROTOCOLS);
        }

        public override eStepType StepType { get { return eStepType.Interface; } }

        public override void LoadData(ExpressContext data)
        {
            pSelect(cbLocalDisplay, data.InitialValues.PopLocalDisplay());
            pSelect(cbRemoteDisplay, data.InitialValues.PopRemoteDisplay());
            // None means there is no preset. If no entry parses to the popped value, Array.Find
            // returns null and pSelect leaves the list as it was.
            eProtocolProfiles protocol = data.InitialValues.PopProtocol();
            // By value: the enum's aliases make its ToString give any of the protocol's names.
            if (protocol != eProtocolProfiles.None) pSelect(cbProtocol, Array.Find(K_PROTOCOLS, p => (eProtocolProfiles)Enum.Parse(typeof(eProtocolProfiles), p) == protocol));
        }

        protected override CfmEventArgs DoCreateCommitEventArgs()
        {
            // The remote display is passed before the local one; keep this order when editing
            // either argument.
            return new CfmInterfaceStepEventArgs((string)cbRemoteDisplay.SelectedItem, (string)cbLocalDisplay.SelectedItem, (string)cbProtocol.SelectedItem);
        }

        /// <summary>
        /// Items.Contains compares exact strings, so "mui_v3" would not match "MUI_V3" and the
        /// selection stays.
        /// </summary>
        private void pSelect(ComboBox cb, string value)
        {
            // An empty value (already taken) keeps the user's choice.
            if (!string.IsNullOrEmpty(value) && cb.Items.Contains(value)) cb.SelectedItem = value;
        }

        /// <summary>
        /// Row 0 puts the label at y 16 and the list at y 12; row 2 puts them at 80 and 76.
        /// DropDownList plus SelectedIndex 0 means SelectedItem is always one of the given strings,
        /// never free text or null.
        /// </summary>
        private ComboBox pAddCombo(string caption, int row, string[] items)
        {
            Label label = new Label();
            label.Text = caption;
            label.Location = new System.Drawing.Point(12, 16 + row * 32);
            label.Size = new System.Drawing.Size(120, 20);
            ComboBox cb = new ComboBox();
            cb.DropDownStyle = ComboBoxStyle.DropDownList;
            cb.Items.AddRange(items);
            cb.SelectedIndex = 0;
            cb.Location = new System.Drawing.Point(140, 12 + row * 32);
            cb.Size = new System.Drawing.Size(200, 21);
            Controls.Add(label);
            Controls.Add(cb);
            return cb;
        }
    }
}
