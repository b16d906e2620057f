using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Lists the sections of the editor that have errors.
    /// </summary>
    internal partial class ErrorsSummaryDialog : Form
    {
        public ErrorsSummaryDialog(List<string> source)
        {
            InitializeComponent();
            foreach (string section in source)
                lstSections.Items.Add(section);
        }
    }
}
