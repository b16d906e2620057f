/*
 * Displays the BACnet network settings it is given. The constructor stores them, builds the
 * designer layout, replaces the title and icon, and then writes the router IP address, router UDP
 * port and network number as text into the value labels. The Close button just closes the form.
 */
using System;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{
    /// <summary>
    /// Class report whose shows information to use
    /// </summary>
    public partial class FrmScanReport : Form
    {
        #region Fields (2)

        INetworkParameters _networkInterfacePars;

        #endregion Fields
        #region Constructors (1)

        /// <summary>
        /// Constructor class
        /// </summary>
        public FrmScanReport(INetworkParameters NetworkInterfaceSettings)
        {
            _networkInterfacePars = NetworkInterfaceSettings;
            // Must run before _init and _setUIReportInfo, because it creates the labels they write
            // to and sets the designer title that _init then replaces.
            InitializeComponent();
            _init();
            _setUIReportInfo();
        }

        #endregion Constructors
        #region Methods (4)

        // Private Methods (4) 

        private void _init()
        {         
            this.Text = "Scan Network Report";            
            System.Drawing.IconConverter ic = new System.Drawing.IconConverter();
            this.Icon = Resources.Warning; 
        }

        private void _setUIReportInfo()
        {
            // The parameters object is required: a null argument makes these reads throw inside
            // the constructor.
            _lbRouterIPValue.Text = _networkInterfacePars.IPAddress.ToString();
            _lbRouterUDPValue.Text = _networkInterfacePars.UDPPort.ToString();       
            _lbNetworkNumberValue.Text = _networkInterfacePars.NetworkNumber.ToString();   
        }

        private void _btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        #endregion Methods
    }
}
