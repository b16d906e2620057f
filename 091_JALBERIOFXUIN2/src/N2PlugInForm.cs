using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.N2
{
    /// <summary>
    /// The N2 profile editor: the standard points and, where the device's configuration shows
    /// them, the custom points of the application, edited through the controller. OK closes only
    /// on a valid profile (every point on the network named and numbered).
    /// </summary>
    public partial class N2PlugInForm : Form
    {
        private Controller _controller;

        public N2PlugInForm(Controller controller)
        {
            _controller = controller;
            InitializeComponent();
            // Mono creates the form's binding context on the first list edit and rebinds the grids there,
            // which ended that edit with no point type: it is created here.
            BindingContext = new BindingContext();
            gridStandardPoint.InitializeComponent();
            gridStandardPoint.Controller = controller;
            gridCustomPoint.InitializeComponent();
            gridCustomPoint.Controller = controller;
            Text = "N2 Profile - " + controller.DeviceName;
            if (!controller.IsCustomPointsTabVisible())
                tabControl.TabPages.Remove(tabPageCustomPoints);
        }

        public GridStandardPoint GridStandardPoint
        {
            get { return gridStandardPoint; }
        }

        public GridCustomPoint GridCustomPoint
        {
            get { return gridCustomPoint; }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (!gridStandardPoint.IsValidProfile())
            {
                MessageBox.Show("Every point on the network needs a short name, a long name and a point address.", "N2 Profile",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void btnRecalculate_Click(object sender, EventArgs e)
        {
            gridStandardPoint.RecalculateNumber();
        }

        private void btnSummary_Click(object sender, EventArgs e)
        {
            _controller.showSummary();
        }
    }
}
