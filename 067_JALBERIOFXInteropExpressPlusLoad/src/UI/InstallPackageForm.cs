/*
 * Dialog that edits the given settings object in place. The constructor copies its values into the
 * checkboxes and the path box. Each checkbox click, a confirmed folder browse, and OK write their
 * values straight back into the object. The object therefore already holds those changes whichever
 * way the dialog closes. Callers read the result through ResultSettings.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.UI
{
    public partial class InstallPackageForm : Form
    {
        IAppWizardsSettingsResult _settings;
        /// <summary>
        /// When false, FormClosing forces the dialog result to Cancel.
        /// </summary>
        bool _userRequestCloseFromButtons;
        bool _allowApxInstall;
        

        public InstallPackageForm( string sourcePath , IAppWizardsSettingsResult res , bool allowApxInstall )
        {
            InitializeComponent();

            _allowApxInstall = allowApxInstall;
            _settings = res;
            // The tab control receives the source path and the same install flag that is stored in
            // the field above.
            tabRegisterTemplate1.Init(sourcePath, true , allowApxInstall );
            FormClosing += new FormClosingEventHandler(InstallPackageForm_FormClosing);

            
            _userRequestCloseFromButtons = true;


            // Runs after the tab control is set up, and may write a default output path into the
            // settings.
            _updateControlData();
        }

        public IAppWizardsSettingsResult ResultSettings()
        {
            return _settings;
        }

        void InstallPackageForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_userRequestCloseFromButtons == false)
            {
                DialogResult = DialogResult.Cancel;
            }
        }

        private void _btnOk_Click(object sender, EventArgs e)
        {
            // The comparison ignores case, so an edit that only changes case keeps the stored
            // value: typing "c:\out" over "C:\Out" compares equal and leaves "C:\Out".
            if ( string.Compare( _txtoutput.Text , _settings.OutputPath , true )  !=  0 )
                _settings.OutputPath = _txtoutput.Text;
            DialogResult = DialogResult.OK;
            
            Close();
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            _userRequestCloseFromButtons = true;
        }

        private void _btnBrowse_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog d = new FolderBrowserDialog();
            d.Description = "Select the destination folder";
            // The folder browser starts at the current output path only when one is set.
            if (string.IsNullOrEmpty(_settings.OutputPath) == false)
                d.SelectedPath = _settings.OutputPath;

            if (d.ShowDialog() == DialogResult.OK)
            {
                _txtoutput.Text = d.SelectedPath;
                _settings.OutputPath = _txtoutput.Text;
            }
        }


        void _updateControlData()
        {
            _chkHWDoc.Checked = _settings.RequiredHwIODocumentation;
            _chkProtocol.Checked = _settings.RequiredProtocolDocumentation;
            // The setting is an integer, and only 1 counts as checked, so a stored 2 shows
            // unchecked. The click handler writes back only 1 or 0.
            _chkResFiles.Checked = _settings.RequiredProtocolSupportFile == 1;

            // With no stored path, the user's Personal folder is used if it exists. Otherwise the
            // settings and the text box stay empty.
            if (string.IsNullOrEmpty(_settings.OutputPath))
            {

                string p = Environment.GetFolderPath(Environment.SpecialFolder.Personal);

                if (System.IO.Directory.Exists(p) == true)
                {
                    _settings.OutputPath = p;
                    _txtoutput.Text = p;
                }
            }
            else
                _txtoutput.Text = _settings.OutputPath;

        }

        private void _chkProtocol_Click(object sender, EventArgs e)
        {
            _settings.RequiredProtocolDocumentation = _chkProtocol.Checked;
        }

        private void _chkResFiles_Click(object sender, EventArgs e)
        {
            _settings.RequiredProtocolSupportFile = _chkResFiles.Checked == true ? 1 : 0;
        }

        private void _chkHWDoc_Click(object sender, EventArgs e)
        {
            _settings.RequiredHwIODocumentation = _chkHWDoc.Checked;
        }

        private void _txtoutput_Validating(object sender, CancelEventArgs e)
        {
            // Directory.Exists returns false for an empty string, so a blank entry is rejected
            // too. Setting Cancel keeps focus in the box until a valid folder is entered.
            if (!Directory.Exists(_txtoutput.Text))
            {
                MessageBox.Show("Current Files Location: "+ _txtoutput.Text + " does not exist"  , "Warning" , MessageBoxButtons.OK , MessageBoxIcon.Warning );
                _txtoutput.Text = _settings.OutputPath;
                e.Cancel = true;
            }

        }
    }
}
