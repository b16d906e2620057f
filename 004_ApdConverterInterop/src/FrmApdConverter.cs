/*
 * Converts one apd file and reports what happened through Result. The constructor points the
 * conversion server at the file, reads its Configuration/Device text as the device to offer, and
 * hooks the server's progress events to the bar and status label. On Convert, the checked
 * protocol, the backup box and the device text go to the server. The device is converted
 * separately only when the user changed it.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using ApdConverter;
using JALBERIO.Common;

namespace ApdConverterInterop
{
    /// <summary>
    /// Converts an apd file written before 4.0 in place: the user picks the protocol of its
    /// profile, the backup and the device; the original goes to Backup\&lt;name&gt;_old.apd.
    /// </summary>
    public partial class FrmApdConverter : Form
    {
        private ApdConverterServer _server;
        private string _oldDevice;
        /// <summary>
        /// Starts as canceled, so closing with Cancel or the window frame reports
        /// ConversionCanceled; only btnConvert_Click changes it.
        /// </summary>
        private int _result = (int)FormResult.ConversionCanceled;

        public FrmApdConverter(string dbPath, string oldFile)
        {
            InitializeComponent();

            _server = new ApdConverterServer(new DBConnections(dbPath));
            _server.OldApdFile = oldFile;
            // Both paths name the same file, so the converted output replaces the input.
            _server.NewApdFile = oldFile;
            _server.Loading += new LoadingHandler(_server_Loading);

            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs and entities named in the file are not fetched while
            // loading.
            doc.XmlResolver = null;
            doc.Load(oldFile);
            XmlNode device = doc.SelectSingleNode("Configuration/Device");
            // A file without a Device element gives an empty string, which btnConvert_Click then
            // treats as the unchanged value.
            _oldDevice = device == null ? "" : device.InnerText;

            lblFile.Text = oldFile;
            txtDevice.Text = _oldDevice;
        }

        /// <summary>
        /// A FormResult value.
        /// </summary>
        public int Result
        {
            get { return _result; }
        }

        private void btnConvert_Click(object sender, EventArgs e)
        {
            eConversionType cType = eConversionType.NO_PROTOCOL;
            // All three buttons share one group, so at most one is checked; "None" or no choice
            // gives NO_PROTOCOL.
            if (rbN2.Checked) cType = eConversionType.N2;
            else if (rbLON.Checked) cType = eConversionType.LON;

            btnConvert.Enabled = false;
            try
            {
                _server.Convert(cType, chkBackup.Checked, txtDevice.Text);
                // This is an exact string comparison, so a change of letter case alone also
                // triggers the device conversion.
                if (txtDevice.Text != _oldDevice)
                    _server.ConvertDevice(txtDevice.Text);
                _result = (int)FormResult.ConversionDone;
                // On a modal form, setting DialogResult closes it, so the disabled button is never
                // re-enabled.
                DialogResult = DialogResult.OK;
            }
            catch (ApdConversionException ex)
            {
                _result = (int)FormResult.ConversionFails;
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                DialogResult = DialogResult.Abort;
            }
        }

        private void _server_Loading(object sender, LoadingEventArgs e)
        {
            progressBar.Value = e.Percent;
            lblStatus.Text = e.Text;
            // Convert runs inside the click handler on the UI thread, so without this forced
            // repaint the bar and label would not change until it returns.
            Update();
        }
    }
}
