/*
 * Dialog that lists the offered file types, all checked at first, and a folder that defaults to
 * the user's Personal folder. On OK it checks that the folder exists. It then pairs each checked
 * type with the path folder + type name + extension, dropping missing files when built for
 * download. It stores that list in FilesList and closes with DialogResult.OK, and the caller reads
 * FilesList only after that result.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Choice of the device's files to transfer: the checked file types, each with its file in the
    /// chosen folder (the file type's name and extension).
    /// </summary>
    public partial class frmFileSelection : Form
    {
        private ResourceManager _rsM;
        private bool _download;
        private List<KeyValuePair<eJalberioFileTypeID, string>> _filesList;

        public frmFileSelection(string titleKey, ResourceManager rsM, List<eJalberioFileTypeID> fileTypes, bool download)
        {
            InitializeComponent();
            _rsM = rsM;
            _download = download;
            this.Text = Utils.GetTextFromKey(_rsM, titleKey);
            Utils.SetFormControlTextFromResx(_rsM, this, this.lblFolder);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btOk);
            Utils.SetFormControlTextFromResx(_rsM, this, this.btCancel);
            foreach (eJalberioFileTypeID fileType in fileTypes)
                this.clbFileTypes.Items.Add(fileType, true);
            this.txtFolder.Text = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        }

        /// <summary>
        /// The checked file types with their full file names; null until the dialog is confirmed.
        /// </summary>
        public List<KeyValuePair<eJalberioFileTypeID, string>> FilesList
        {
            get { return _filesList; }
        }

        /// <summary>
        /// Any type not listed here falls back to .bin.
        /// </summary>
        private static string _extension(eJalberioFileTypeID fileType)
        {
            switch (fileType)
            {
                case eJalberioFileTypeID.Application: return ".apd";
                case eJalberioFileTypeID.CommProSkin: return ".cn2o";
                case eJalberioFileTypeID.BuilderExpressSkin: return ".skc";
                case eJalberioFileTypeID.Trend: return ".jtf";
                default: return ".bin";
            }
        }

        private void btBrowse_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog();
            dialog.SelectedPath = this.txtFolder.Text;
            // A cancelled browse keeps the folder text as it was.
            if (dialog.ShowDialog(this) == DialogResult.OK)
                this.txtFolder.Text = dialog.SelectedPath;
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            // A missing folder shows an error and leaves the dialog open, so FilesList stays as it
            // was before.
            if (!Directory.Exists(this.txtFolder.Text))
            {
                MessageBox.Show(Utils.GetFormConstFromResx(_rsM, this, "FOLDER_NOT_FOUND"),
                    Utils.GetTextFromKey(_rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            List<KeyValuePair<eJalberioFileTypeID, string>> files = new List<KeyValuePair<eJalberioFileTypeID, string>>();
            // CheckedItems holds the enum values added in the constructor, so the cast in the loop
            // holds.
            foreach (eJalberioFileTypeID fileType in this.clbFileTypes.CheckedItems)
            {
                // For example, Trend in folder Docs gives Docs\Trend.jtf.
                string fileName = Path.Combine(this.txtFolder.Text, fileType.ToString() + _extension(fileType));
                // In download mode a file that is not on disk is skipped silently, so the list can
                // be empty even though the dialog returns OK.
                if (_download && !File.Exists(fileName))
                    continue;
                files.Add(new KeyValuePair<eJalberioFileTypeID, string>(fileType, fileName));
            }
            // Set before closing, so the caller sees it once ShowDialog returns.
            _filesList = files;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
