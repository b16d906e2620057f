/*
 * Lets the user pick two application files and a destination folder, then passes the three paths
 * to FilesGenerator.GenerateFiles. All three buttons share one click handler, which tells them
 * apart by reference and fills the path fields declared in the designer partial class through
 * _LaunchDialog. Paths persist between clicks, so both browse buttons must have returned a path
 * before Create files generates anything. Outcomes appear in the status label, green on success
 * and red on error.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using IOMetaAppFilesMaker.Properties;

namespace IOMetaAppFilesMaker
{
    public partial class frmMain : Form
    {
        private enum FileDialogType
        {
            Open,
            Save,
            Folder
        }

        private FilesGenerator _fg;

        /// <summary>
        /// Constructor.
        /// </summary>
        public frmMain()
            : base()
        {
            InitializeComponent();

            // Must run after InitializeComponent, because the buttons it subscribes to are only
            // created there; in the reverse order this line would throw NullReferenceException.
            _registerEvents();

            _fg = new FilesGenerator();
        }

        /// <summary>
        /// Generic button click method.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btn_Click(object sender, EventArgs e)
        {
            Button btn = sender as Button;

            try
            {
                if (btn == btnBrowseXM07)
                {
                    // A cancelled dialog returns an empty string, which replaces any earlier path
                    // and blanks the label.
                    _xm07Path = _LaunchDialog(FileDialogType.Open);
                    this.lblAppXM07Path.Text = _xm07Path;
                }
                else if (btn == this.btnBrowseXM14)
                {
                    _xm14Path = _LaunchDialog(FileDialogType.Open);
                    this.lblAppXM14Path.Text = _xm14Path;
                }
                else if (btn == this.btnCreateFiles)
                {
                    _destinationFolder = _LaunchDialog(FileDialogType.Folder);

                    // Files are generated only when all three paths are non-empty; otherwise the
                    // click does nothing and the status label keeps its previous text.
                    if (_destinationFolder != string.Empty && _xm07Path != string.Empty && _xm14Path != string.Empty)
                    {
                        // launch
                        _fg.GenerateFiles(_xm07Path, _xm14Path, _destinationFolder);

                        this.stLabel.Text = "IOM files have been created in: " + _destinationFolder;
                        this.stLabel.ForeColor = Color.Green;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception from a dialog or from GenerateFiles lands here and is shown as its
                // message.
                this.stLabel.Text = "Error: " + ex.Message;
                this.stLabel.ForeColor = Color.Red;
            }
        }

        private void _registerEvents()
        {
            btnBrowseXM07.Click += new EventHandler(btn_Click);
            btnBrowseXM14.Click += new EventHandler(btn_Click);
            btnCreateFiles.Click += new EventHandler(btn_Click);
        }

        private string _LaunchDialog(FileDialogType type)
        {
            // Stays empty when the user cancels, which the click handler treats as no selection.
            string retVal = string.Empty;
            CommonDialog dlg = null;

            switch (type)
            {
                case FileDialogType.Open:
                    dlg = new OpenFileDialog();
                    (dlg as OpenFileDialog).Filter = Resources.APPLICATION_FILTER;
                    break;

                case FileDialogType.Save:
                    dlg = new SaveFileDialog();
                    (dlg as SaveFileDialog).Filter = Resources.APPLICATION_FILTER;
                    break;

                case FileDialogType.Folder:
                    dlg = new FolderBrowserDialog();
                    (dlg as FolderBrowserDialog).ShowNewFolderButton = false;
                    break;
            }

            if (dlg.ShowDialog() == DialogResult.OK)
            {
                // OpenFileDialog and SaveFileDialog derive from FileDialog and expose FileName;
                // FolderBrowserDialog does not, so its result is read from SelectedPath.
                if (dlg is FileDialog)
                {
                    retVal = (dlg as FileDialog).FileName;
                }
                else
                {
                    retVal = (dlg as FolderBrowserDialog).SelectedPath;
                }
            }

            return retVal;
        }
    }
}
