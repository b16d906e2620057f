/*
 * Shows the given text in a fixed-size "Information" dialog with the system information icon and
 * an Ok button.
 */
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.BACnet
{
    public partial class MessageFrm : Form
    {
        public MessageFrm(string infoText)
        {
            InitializeComponent();
            _initControls(infoText);
        }

        private void _initControls(string infoText)
        {
            Text = "Information";
            picInfo.Image = SystemIcons.Information.ToBitmap();
            lblMsg.Text = infoText;
        }


    }
}
