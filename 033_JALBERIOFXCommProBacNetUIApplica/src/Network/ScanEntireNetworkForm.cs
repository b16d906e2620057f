/*
 * Asks the user to confirm a discovery of all devices on the network. It shows localized warning
 * text and an estimated duration in whole minutes, built from the value passed to the constructor.
 * Yes or No sets DialogResult, marks CompletedOperation and closes the form, so a caller reads
 * both after the dialog returns.
 */
using System;
using System.Windows.Forms;

using DevComponents.DotNetBar;
using JALBERIO.FXCommProBacNet.UI.Application;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.Network;

namespace JALBERIO.FXCommProBacNet.UI.Application.Network
{    
    /// <summary>
    /// Form discovery all network
    /// </summary>
    public partial class ScanEntireNetworkForm : Form
    {
        #region Fields (3)
       
        /// <summary>
        /// Holds the assembled duration sentence: localized part A, the minute count, then
        /// localized part B.
        /// </summary>
        string _labelStr;
        int _approximatelyTimeDuration;
        bool _completedOperation;
       
        #endregion  Fields

        #region Properties (1)

        /// <summary>
        /// True only after Yes or No was clicked; it stays false if the form is closed any other
        /// way, such as from the title bar.
        /// </summary>
        public bool CompletedOperation
        {
            get { return _completedOperation; }
        }

        #endregion Properties

        #region Constructors (1)

        public ScanEntireNetworkForm(int ApproximatelyTimeDuration)
        {
            _approximatelyTimeDuration = ApproximatelyTimeDuration;
            _completedOperation = false;
            InitializeComponent();
            _init();
        }

        #endregion Constructors

        #region Methods (3)

        // Private Methods (3) 

        private void _init()
        {
            this.Text = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_DISCOVERY_ALL_NETWORK);
            //set groupbox
            _groupBox.Text = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_WARNING);

            //set reason
            _lbReason.Text = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_DISCOVERY_ALL_NETWORK_WARINGING);

            //set message approximate time
            _labelStr = BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_DISCOVERY_TIME_PART_A);
            // Integer division by 60 rounds down, and any result of zero or less is raised to 1.
            // For example, 150 gives 2, 45 gives 0 and then 1, so the text never shows 0 minutes.
            int value = _approximatelyTimeDuration / 60;
            value = value <= 0 ? 1 : value;
            _labelStr = _labelStr + " " + value.ToString() + " ";
            _labelStr += BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_DISCOVERY_TIME_PART_B);

            _lbApproximatelyTime.Text = _labelStr;
            this.Icon = Resources.Warning; 
        }            

        private void _btnYes_Click(object sender, EventArgs e)
        {
            _completedOperation = true;
            // The caller tells Yes from No by DialogResult, since both handlers set
            // CompletedOperation to true.
            this.DialogResult = DialogResult.Yes;
            this.Close();
        }

        private void _BtnNo_Click(object sender, EventArgs e)
        {
            _completedOperation = true;
            this.DialogResult = DialogResult.No;
            this.Close();
        }

        #endregion Methods
    }
}
