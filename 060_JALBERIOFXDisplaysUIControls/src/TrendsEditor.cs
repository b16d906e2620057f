/*
 * Shows a set of application trends as a list of display names and lets the user rename the
 * selected one. SetContents fills the list and keeps the set. Row i is read back as mTrends[i], so
 * the rows must follow the set's enumeration order. A rename is written to the trend when the text
 * box is validated and is mirrored into the list row; HasErrors then reports any trend left
 * without a name.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Trends;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Lists the trends; the display name of the one selected is edited below.
    /// </summary>
    public partial class TrendsEditor : UserControl, ITrendsEditor
    {
        private GenericSet<IApplicationTrend> mTrends;

        public TrendsEditor()
        {
            InitializeComponent();
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void SetContents(GenericSet<IApplicationTrend> trends, IDisplay display)
        {
            mTrends = trends;
            txtName.MaxLength = display.MaxStringLength;
            lstTrends.Items.Clear();
            if (trends != null)
                foreach (IApplicationTrend trend in trends)
                    lstTrends.Items.Add(trend.DisplayName);
            // The box stays disabled until a row is selected, so a rename cannot target a trend
            // before one is chosen.
            txtName.Enabled = false;
        }

        public bool HasErrors
        {
            get
            {
                if (mTrends != null)
                    foreach (IApplicationTrend trend in mTrends)
                        if (string.IsNullOrEmpty(trend.DisplayName))
                            return true;
                return false;
            }
        }

        private IApplicationTrend SelectedTrend
        {
            get
            {
                int index = lstTrends.SelectedIndex;
                return (mTrends != null && index >= 0 && index < mTrends.Count) ? mTrends[index] : null;
            }
        }

        private void lstTrends_SelectedIndexChanged(object sender, EventArgs e)
        {
            IApplicationTrend trend = SelectedTrend;
            txtName.Enabled = trend != null;
            txtName.Text = trend != null ? trend.DisplayName : "";
        }

        private void txtName_Validated(object sender, EventArgs e)
        {
            IApplicationTrend trend = SelectedTrend;
            if (trend == null) return;
            trend.DisplayName = txtName.Text;
            // Replacing the row text keeps the list in step with the new name. An empty name is
            // accepted here and surfaces through HasErrors.
            lstTrends.Items[lstTrends.SelectedIndex] = trend.DisplayName;
        }
    }
}
